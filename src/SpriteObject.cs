/*
 * Sprite-backed game object that pairs a Cocos2D sprite with a Box2D GameBody. SetBody builds the
 * body through BodyFactory, and AfterSetBody links it back to this object. AddSprite caches the
 * image and wraps it in a SpriteHolder, and SetPositionAndAngle copies the body's position and
 * angle onto the sprite with stored offsets. Movement is a chain of one-shot scheduled steps
 * (forward, reverse, then repeat or stop and return to start) that share the IsMoving, FirstMove
 * and KeepMoving flags. Fades and a polling wait report back through delegates.
 */
using System;
using System.Collections.Generic;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
    public abstract class SpriteObject : CCSprite, IGameObject, IHasBody, IZoomTarget
    {

        #region Fields 

        /// <summary>
        /// Held in degrees: SetOffset converts it from radians, and SetPositionAndAngle subtracts
        /// it from the incoming angle.
        /// </summary>
        public float OffSetAngle;
        private OnFadeInComplete fadeInComplete;
        private OnFadeOutComplete fadeOutComplete;
        private GameBody gamebody;
        private OnObjectStopMoving objectStopMoving;
        /// <summary>
        /// Added to the incoming position in SetPositionAndAngle; SetOffset replaces it with the
        /// sprite's start position.
        /// </summary>
        public CCPoint OffSetLocation = new CCPoint(0, 0);
        protected string imagespritename = "";
        /// <summary>
        /// Set from the parameters in the constructor; OnImpactStart uses it to choose which sound
        /// to play.
        /// </summary>
        protected ImpactSound Sound;

        #endregion


        public abstract b2BodyType Getb2BodyType();

        public bool HasSprite()
        {
            return true;
        }

        public event OnFadeInComplete ObjectFadeInComplete
        {
            // Lock-free add: read the current delegate, combine in the new handler, and swap it in
            // only if the field still holds what was read. If another thread changed it first, the
            // loop retries with the newer value so neither change is lost.
            add
            {
                OnFadeInComplete original;
                OnFadeInComplete current = fadeInComplete;
                do
                {
                    original = current;
                    OnFadeInComplete modified = (OnFadeInComplete)Delegate.Combine(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref fadeInComplete, modified, original);
                }
                while ((object)current != (object)original);
            }
            // Same retry loop as add, but with Delegate.Remove; removing a handler that was never
            // subscribed leaves the delegate unchanged.
            remove
            {
                OnFadeInComplete original;

                OnFadeInComplete current = fadeInComplete;


                do
                {
                    original = current;
                    OnFadeInComplete modified = (OnFadeInComplete)Delegate.Remove(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref fadeInComplete, modified, original);
                }
                while ((object)current != (object)original);
            }
        }

        /// <summary>
        /// Uses the same compare-and-retry pattern as ObjectFadeInComplete.
        /// </summary>
        public event OnFadeOutComplete ObjectFadeOutComplete
        {
            add
            {
                OnFadeOutComplete original;

                OnFadeOutComplete current = fadeOutComplete;


                do
                {
                    original = current;
                    OnFadeOutComplete modified = (OnFadeOutComplete)Delegate.Combine(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref fadeOutComplete, modified, original);
                }
                while ((object)current != (object)original);
            }
            remove
            {
                OnFadeOutComplete original;

                OnFadeOutComplete current = fadeOutComplete;

                do
                {
                    original = current;
                    OnFadeOutComplete modified = (OnFadeOutComplete)Delegate.Remove(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref fadeOutComplete, modified, original);
                }
                while ((object)current != (object)original);
            }
        }
        /// <summary>
        /// Handlers run once, half a second after a stopped move has sent the body back to its
        /// start.
        /// </summary>
        public event OnObjectStopMoving ObjectStopMoving
        {
            add
            {
                OnObjectStopMoving original;

                OnObjectStopMoving current = objectStopMoving;

                do
                {
                    original = current;
                    OnObjectStopMoving modified = (OnObjectStopMoving)Delegate.Combine(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref objectStopMoving, modified, original);
                }
                while ((object)current != (object)original);
            }
            remove
            {
                OnObjectStopMoving original;

                OnObjectStopMoving current = objectStopMoving;

                do
                {
                    original = current;
                    OnObjectStopMoving modified = (OnObjectStopMoving)Delegate.Remove(original, value);
                    current = System.Threading.Interlocked.CompareExchange(ref objectStopMoving, modified, original);
                }
                while ((object)current != (object)original);
            }
        }
        /// <summary>
        /// Set by DoWhenNotMoving and run once the body comes to rest.
        /// </summary>
        private WhenNotMoving WhenNotMovingAction { get; set; }


        #region Virtual methods


        /// <summary>
        /// OnAfterCreate is called after everything is complete.  This should only be
        /// called once after a stage or objects is added to the layer.
        /// </summary>

        public virtual void OnAfterCreate()
        {
        }

        /// <summary>
        /// Hook that runs at the end of AddSprite, after the sprite and its holder exist.
        /// </summary>
        public virtual void OnAfterAddSprite()
        {
        }

        #endregion

        #region IGameObject Members

        public bool IsBatchItem { get; set; }

        public bool GetIsBatchItem()
        {
            return IsBatchItem;
        }
        public void SetParent()
        {
            // Delegates to the sprite holder; before AddSprite has created one, it only logs the
            // object's name.
            if (SpriteContainer != null)
                SpriteContainer.SetParent();
            else
                CCLog.Log("No Parent: " + Name);
        }
        #endregion

        #region Constructors
        public SpriteObject(BodyType type, GameObjectParameters gameparams)
        {
            ObjectBodyType = type;
            // FirstMove starts true, so the first StartMove asks for the first-move velocity.
            FirstMove = true;
            IsMoving = false;

            // With null parameters the name stays null, the sound and KeepMoving keep their
            // defaults, and the body is not registered with the world.
            if (gameparams != null)
            {
                Name = gameparams.Name;
                Sound = GameSounds.SharedGameSounds.GetImpactSound(gameparams.Sound);
                KeepMoving = gameparams.KeepMoving;
                GameBody.InitWithWorld(this, gameparams);
            }
        }
        #endregion

        #region IGameObject Members


        public string GetName()
        {
            if (Name == null)
                return "null";

            return Name;
        }

        /// <summary>
        /// Sets the position and rotation of the sprite, applying the stored offsets.
        /// </summary>
        public void SetPositionAndAngle(float X, float Y, float Angle)
        {
            // Example: X = 10 and Y = 5 with OffSetLocation (2, 3) put the sprite at (12, 8), and
            // Angle 90 with OffSetAngle 30 gives a rotation of 60.
            PositionX = X + OffSetLocation.X;
            PositionY = Y + OffSetLocation.Y;
            Rotation = Angle - OffSetAngle;
        }

        #endregion

        #region IHasSensor Members
        public virtual string SpriteFileName
        {
            get { return imagespritename; }
            set { imagespritename = value; }
        }
        public bool IsMoving { get; set; }
        public bool KeepMoving { get; set; }
        public bool FirstMove { get; set; }
        public virtual bool IsSensor(bool isSensor)
        {
            return false;
        }

        public virtual b2Filter GetFilter()
        {
            return GameBody.GetDefaultFilter();
        }

        public virtual void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
        {
            GameBody.SetDefaultShape(fixtureDef, vertices);
        }

        public virtual void SetShape(b2FixtureDef fixtureDef, float radius)
        {
            GameBody.SetDefaultShape(fixtureDef, radius);
        }

        #endregion

        #region IGameItem Members

        public virtual void OnStageStart()
        {
        }

        public virtual void OnStageCreate()
        {
        }

        public void RemoveBody()
        {
            // Because the field is reset to null, a second call does nothing; GetBody then returns
            // null, so the movement methods that call GetBody must not run afterwards.
            if (gamebody != null)
            {
                gamebody.RemoveBody();
                gamebody = null;
            }
        }
        public virtual bool IsAllowableParentObject(GameBody parent)
        {
            // Only a zoom zone body may act as this object's parent.
            return parent.GameBodyType == BodyType.ZoomZone;
        }

        #endregion

        #region IHasGameBody Members

        public BodyType GetBodyType()
        {
            return ObjectBodyType;
        }

        public GameBody GetBody()
        {
            return gamebody;
        }

        public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs, bool isbullet)
        {
            gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs, isbullet);
            AfterSetBody();
        }

        public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs)
        {
            gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs);
            AfterSetBody();
        }

        public void AfterSetBody()
        {
            // UserData points back at this object so contact handlers such as Hitter's can cast it
            // to IHasBody. OnAfterCreate runs after every SetBody call, so building a body twice
            // runs it twice.
            gamebody.UserData = this;
            OnAfterCreate();
        }
        #endregion


        #region CustomGameObjectMembers

        public BodyType ObjectBodyType { get; set; }


        #endregion

        #region IHasContactListener Members

        public virtual void OnImpactEnd(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
        }

        public virtual void OnImpactInternalStart(b2Fixture fixture)
        {
        }

        public virtual void OnImpactInternalEnd(b2Fixture fixture)
        {
        }

        public virtual void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            var speed = GetBody().GetCollisionSpeedFromBody(bodyNode);

            // Sound plays only above a collision speed of 2: a hit at 1.5 is silent, while one at
            // 3 plays the sound chosen by Sound. A value with no case below plays nothing.
            if (speed > 2.0f)
            {
                switch (Sound)
                {
                    case ImpactSound.Grass:
                        GameSounds.SharedGameSounds.PlayGrassImpactSound();
                        break;

                    case ImpactSound.Wood:
                        GameSounds.SharedGameSounds.PlayWoodImpactSound();
                        break;

                    case ImpactSound.IceBreakBig:
                        GameSounds.SharedGameSounds.PlayIceBreakBig();
                        break;

                    case ImpactSound.IceBreakMed:
                        GameSounds.SharedGameSounds.PlayIceBreakMedium();
                        break;

                    case ImpactSound.IceBreakSmall:
                        GameSounds.SharedGameSounds.PlayIceBreakSmall();
                        break;

                    case ImpactSound.Snow:
                        GameSounds.SharedGameSounds.PlaySnowImpactSound();
                        break;

                    case ImpactSound.Ice:
                        GameSounds.SharedGameSounds.PlayIceImpactSound();
                        break;

                    case ImpactSound.Sand:
                        GameSounds.SharedGameSounds.PlaySandImpactSound();
                        break;

                    case ImpactSound.Stone:
                        GameSounds.SharedGameSounds.PlayStoneImpactSound();
                        break;

                    case ImpactSound.Metal:
                        GameSounds.SharedGameSounds.PlayMetalImpactSound();
                        break;
                }
            }
        }

        #endregion

        #region IMovable Members

        public void MoveBackToStart(float delta)
        {
            GetBody().MoveBackToStart();
        }

        /// <summary>
        /// objectStopMoving is not null-checked here; SetVelToZeroStopActivate only schedules this
        /// call when objectStopMoving is set.
        /// </summary>
        protected void AfterMoveBackToStart(float delta)
        {
            objectStopMoving.Invoke();
        }
        /// <summary>
        /// This float overload matches the scheduler's callback shape, so ShakeObject can schedule
        /// it. Unlike the bool overload, it leaves KeepMoving unchanged.
        /// </summary>
        public void StartMoving(float delta)
        {
            IsMoving = true;
            MoveForward(0);
        }

        public void StartMoving(bool runContinuously)
        {
            IsMoving = true;
            MoveForward(0);
            // Setting KeepMoving after MoveForward still takes effect, because MoveForward only
            // schedules the reverse step, and KeepMoving is read there.
            KeepMoving = runContinuously;
        }

        public void StopMoving()
        {
            // Only clears KeepMoving, so a cycle already running finishes its reverse step and
            // then takes the stop path.
            KeepMoving = false;
        }

        public void StopMoving(float delta)
        {
            KeepMoving = false;
        }


        public void StartMove()
        {
            CCLog.Log("FirstMove: " + FirstMove);
            // The velocity depends on FirstMove, which is cleared right after. Only the first
            // forward step of a cycle uses the first-move modifier, until ResetMoving sets the
            // flag again.
            GetBody().SetNewVelocity(GetBody().GetVelocityModifier(false, FirstMove));

            if (FirstMove)
                FirstMove = false;

            CCLog.Log("Power X: " + GetBody().PowerX);
            CCLog.Log("Power Y: " + GetBody().PowerY);
        }

        public void MoveForward(float delta)
        {
            StartMove();
            // Example: with MoveDuration 0.5 and KeepMoving false, the forward step starts at 0 s,
            // the reverse at 0.5 s and the stop step at 1.0 s.
            ScheduleOnce(SetVelToReverse, GetBody().MoveDuration);
        }

        public void SetVelToReverse(float delta)
        {
            GetBody().SetNewVelocity(GetBody().GetVelocityModifier(true, FirstMove));

            // KeepMoving decides at each reverse step whether the cycle loops back to MoveForward
            // or ends in SetVelToZeroStopActivate.
            if (KeepMoving)
            {
                ScheduleOnce(MoveForward, GetBody().MoveDuration);
            }
            else
            {
                ScheduleOnce(SetVelToZeroStopActivate, GetBody().MoveDuration);
            }
        }

        public void SetVelToZeroStopActivate(float delta)
        {
            // A body with a parent takes the parent's velocity instead of zero, so it keeps riding
            // along with the parent.
            if (GetBody().ParentGameObject == null)
                GetBody().LinearVelocity = new b2Vec2(0, 0);
            else
                GetBody().LinearVelocity = GetBody().ParentGameObject.LinearVelocity;

            // Resets the flags so the next StartMoving begins a fresh cycle with the first-move
            // velocity.
            ResetMoving();

            MoveBackToStart(0);

            // Stop handlers fire 0.5 s after the body is sent back to its start.
            if (objectStopMoving != null)
                ScheduleOnce(AfterMoveBackToStart, .5f);
        }

        public void ResetMoving()
        {
            FirstMove = true;
            IsMoving = false;
        }


        public void MakeStatic()
        {
            // The body type change is deferred by 0.1 s and runs from the scheduler rather than
            // inside the caller.
            ScheduleOnce(StaticObject, .1f);
        }

        public virtual void StaticObject(float delta)
        {
            gamebody.MakeStatic();
        }

        public void MakeKinematic()
        {
            ScheduleOnce(KinematicObject, .1f);
        }

        public virtual void KinematicObject(float delta)
        {
            gamebody.MakeKinematic();
        }

        public void UnStickObject()
        {
            ScheduleOnce(UnStickObject, .1f);
        }

        public void UnStickObject(float delta)
        {
            // Restores the type the subclass declares through Getb2BodyType, which undoes
            // MakeStatic or MakeKinematic.
            gamebody.SetType(Getb2BodyType());
        }
        #endregion


        #region Synchronous and Event Methods

        public void ShakeObject(int powerx, int powery, float intensity, float shakeduration, float delaybeforestart)
        {
            // The intensity becomes MoveDuration, the time between steps. Example: delay 1,
            // duration 2 and intensity 0.1 start the forward/reverse loop at 1 s, flipping every
            // 0.1 s. At 3 s KeepMoving is cleared, so the loop ends with one more reverse and the
            // stop step that returns the body to its start.
            GetBody().PowerX = powerx;
            GetBody().PowerY = powery;
            GetBody().MoveDuration = intensity;
            KeepMoving = true;
            FirstMove = true;

            ScheduleOnce(StartMoving, delaybeforestart);
            ScheduleOnce(StopMoving, delaybeforestart + shakeduration);
        }


        public void Reset()
        {
            // Unscheduling all selectors also drops pending move steps, fade callbacks and the
            // DoWhenNotMoving poll; IsMoving and FirstMove keep their current values.
            gamebody.StopAllMotion();
            StopAllActions();
            UnscheduleAllSelectors();
            gamebody.MoveBackToStart();
        }

        #endregion


        protected virtual void InitSprite(CCPoint pos, float scale, float opacity, bool flipX, float angle, int zOrder)
        {
            // Batch items take their frame from the batch node's plist. Other sprites take a
            // standalone texture from CacheManager, which AddSprite has cached beforehand.
            if (IsBatchItem)
                InitWithSpriteFrame(CacheManager.GetPListSpriteFrame(BatchNodeLayer.GetFrameName(SpriteFileName), BatchNodeLayer.PListPath));
            else
                InitWithTexture(CacheManager.GetTexture(SpriteFileName));

            // The initial position and angle become the offsets, and the holder receives the same
            // values.
            SetOffset(pos, angle);
            SpriteContainer = new SpriteHolder(this, SpriteFileName, pos, scale, opacity, flipX, angle);
            ZOrder = zOrder;
        }

        public void SetOffset(CCPoint pos, float angle)
        {
            // The angle arrives in radians and is stored in degrees, so π/2 becomes 90.
            OffSetLocation = pos;
            OffSetAngle = CCMacros.CCRadiansToDegrees(angle);
        }

        public void AddImageToCache()
        {
            CacheManager.AddTexture(imagespritename, RAMPriority.High, true, GetBodyType(), GetPixelFormat());
        }

        public virtual SurfaceFormat GetPixelFormat()
        {
            return CacheManager.DefaultSurfaceFormat;
        }

        public virtual void AddImagesToCache()
        {
            AddImageToCache();
        }

        public CMCCNodeHolder GetSpriteHolder()
        {
            return SpriteContainer;
        }

        public CCRect GetWorldBoundingBox()
        {
            // Needs a sprite holder, so call it only after AddSprite or InitSprite.
            return SpriteContainer.WorldBoundingBox;
        }

        public CMCCNodeHolder SpriteContainer { get; protected set; }

        public virtual void AddSprite(string spriteName, float scale, int zOrder, float opacity, CCPoint position, float angle, bool flipX)
        {
            // Order matters. The old sprite is removed first, and the file name is set before
            // caching and initialisation read it. Non-batch images are cached before InitSprite
            // loads the texture, and OnAfterAddSprite runs last.
            RemoveSprite();
            SpriteFileName = spriteName;
            if (IsBatchItem == false)
                AddImagesToCache();
            InitSprite(position, scale, opacity, flipX, angle, zOrder);
            OnAfterAddSprite();
        }

        public CCSprite GetSpriteFromImage(string spriteName)
        {
            return CacheManager.GetSpriteFromTexture(spriteName, RAMPriority.High, true, GetBodyType(), GetPixelFormat());
        }

        public void RemoveSprite()
        {
            if (SpriteContainer != null)
            {
                // Removes every child node of this sprite, then forgets the holder.
                RemoveAllChildrenWithCleanup(true);
                SpriteContainer = null;
            }
        }

        public void RemoveSpriteAndBody()
        {
            // The body is removed first; the node then leaves its parent with cleanup, which also
            // stops its scheduled callbacks.
            RemoveBody();
            RemoveFromParentAndCleanup(true);
        }

        public void FadeOut(float fadetime)
        {
            // Passes the current handler list back in, so subscribed handlers are kept.
            FadeOut(fadetime, fadeOutComplete);
        }

        public void FadeOut(float fadetime, OnFadeOutComplete selector)
        {
            // Replaces every subscribed fade-out handler with selector; passing null clears them
            // all.
            fadeOutComplete = selector;
            SpriteContainer.FadeOut(fadetime);

            // Run the OnFadeOutComplete delegate after fadetime has passed.
            ScheduleOnce(RunAfterFadeOut, fadetime);
        }

        public void RunAfterFadeOut(float delta)
        {
            if (fadeOutComplete != null)
                fadeOutComplete();
        }

        public void FadeIn(float fadetime)
        {
            FadeIn(fadetime, fadeInComplete);
        }

        public void FadeIn(float fadetime, OnFadeInComplete selector)
        {
            // Like FadeOut, this overwrites every subscribed fade-in handler with selector.
            fadeInComplete = selector;
            SpriteContainer.FadeIn(fadetime);

            // Run the FadeInComplete delegate after fadetime has passed.
            ScheduleOnce(RunAfterFadeIn, fadetime);
        }
        public void RunAfterFadeIn(float delta)
        {
            if (fadeInComplete != null)
                fadeInComplete();
        }

        public delegate void WhenNotMoving();

        public void DoWhenNotMoving(WhenNotMoving selector)
        {
            // Replaces any earlier pending action, then polls once per frame from the scheduler.
            WhenNotMovingAction = selector;
            Schedule(DoWhenNotMovingActionDelegate);
        }

        private void DoWhenNotMovingActionDelegate(float dt)
        {
            // Runs the action on the first frame the body is at rest and then stops polling; while
            // WhenNotMovingAction is null, polling keeps going.
            if (!this.GetBody().IsInMotion && WhenNotMovingAction != null)
            {
                WhenNotMovingAction();
                Unschedule(DoWhenNotMovingActionDelegate);
            }
        }

        public void MoveCharacterBackToStart(Character Char)
        {
            // Acts on the given character, not on this object.
            Char.UnStickObject();
            Char.GetBody().StopAllMotion();
            Char.MoveBackToStart();
        }
        #region IZoomTarget Members

        CCPoint IZoomTarget.ConvertToWindowSpace(CCPoint o)
        {
            // Explicit IZoomTarget implementation that forwards to the node's own window-space
            // conversion.
            return base.ConvertToWindowSpace(o);
        }
        #endregion
    }
}
