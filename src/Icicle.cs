/*
 * Icicle that cycles through appear, shake, fall, shatter, fade and regenerate. StartIcifleFall
 * fades it in from zero opacity. The fade-in handler makes its fixtures solid and shakes it, and
 * the shake end makes the body dynamic with its mass. The first solid contact while falling plays
 * the break animation, whose end turns it back into a sensor and fades it out. The fade-out
 * handler hands it to IceStage, resets it to kinematic and reactivates it after RegenDelay. The
 * Falling and Broken flags limit breaking to one hit per fall.
 */
using System;
using Box2D.Dynamics;
using Cocos2D;
using Box2D.Collision.Shapes;
using Box2D.Common;

namespace Alien
{
    public class Icicle : Breakable
    {
        #region Constants

        public const float DefaultIcicleMass = 6.62277f;
        public const float DefaultIcicleFallDelay = 1f;
        public const float DefaultIcicleRegenDelay = 1f;

        public const float FadeInTime = 1.5f;
        public const int FramesNumber = 5;
        public const float AnimInterval = Constants.GameAnimationInterval;

        private const int ShakePowerX = 5;
        private const float ShakeIntensity = 0.025f;
        #endregion

        #region Properties
        public float Mass { get; private set; }
        public float RegenDelay { get; private set; }
        public float FallDelay { get; private set; }

        private bool Falling { get; set; }
        private bool CanBreak { get { return !Broken && Falling; } }
        #endregion
        #region Overriden Methods

        public override b2Filter GetFilter()
        {
            return new b2Filter()
            {
                categoryBits = GameBody.CollisionCategoryIcicle,
                maskBits = 9
            };
        }

        public override void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
        {
            var shape = new b2PolygonShape();
            shape.Set(vertices, vertices.Length);
            fixtureDef.shape = shape;
            // Fixtures start as sensors so an invisible, hanging icicle does not collide;
            // OnObjectFadeInComplete switches this off.
            fixtureDef.isSensor = true;
        }

        public override b2BodyType Getb2BodyType()
        {
            // Kinematic while hanging, so gravity has no effect until Fall switches the body to
            // dynamic.
            return b2BodyType.b2_kinematicBody;
        }
        #endregion
        #region Constructors
        public Icicle(GameObjectParameters param, float mass, float regendelay,float falldelay)
            : base(BodyType.Icicle, param, InvalidGroup, AnimInterval, FramesNumber)
        {
            Mass = mass;
            RegenDelay = regendelay;
            FallDelay = falldelay;

            // These three handlers drive the whole cycle, so they are wired once here and reused
            // on every regeneration.
            ObjectStopMoving += OnShakeComplete;
            ObjectFadeInComplete += OnObjectFadeInComplete;
            ObjectFadeOutComplete += OnObjectFadeOutComplete;

            GetBody().SetAllFixturesSensor(true);
            
        }
        #endregion
        #region Override Methods
        protected override void InitSprite(CCPoint pos, float scale, float opacity,
                                           bool flipX, float angle, int zOrder)
        {
            // Opacity is forced to 0 whatever the argument, so the icicle stays invisible until
            // StartIcifleFall fades it in.
            base.InitSprite(pos, scale, 0, flipX, angle, zOrder);
        }
        #endregion

        #region Methods

        public void StartIcifleFall()
        {
            FadeIn(FadeInTime);
        }
        public override bool IsSensor(bool isSensor)
        {
            return true;
        }
        public void OnObjectFadeInComplete()
        {
            GetBody().SetAllFixturesSensor(false);
            // The fall starts from OnShakeComplete, which the constructor wires to
            // ObjectStopMoving; FallDelay and FadeInTime are passed through to the shake.
            ShakeObject(ShakePowerX, 0, ShakeIntensity,FallDelay, FadeInTime);
        }
        public void OnShakeComplete()
        {
            Fall();
        }
        private void Fall()
        {
            // The stored mass is applied once the body is dynamic, and Falling makes CanBreak
            // true.
            GetBody().MakeDynamic();
            GetBody().Mass = Mass;
            Falling = true;
        }
        #endregion


        #region Breakable Override Methods
        public override void OnImpactStart(ContactListener listener, GameBody bodyNode,
                                           b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            // Contacts with sensor fixtures are ignored; setting Broken stops a second break
            // during the same fall.
            if (!fixtureExternal.IsSensor)
            {
                if (CanBreak)
                {
                    OnHit();
                    Broken = true;
                }
            }
        }
        private void OnHit()
        {
            PlayBreakAnimation();
            PlayBreakSound();
        }
        protected override void PlayBreakSound()
        {
            GameSounds.SharedGameSounds.PlayIceBreakSmall();
        }
        protected override void OnAnimationFinished()
        {
            // Turned back into a sensor before fading so the shattered icicle no longer collides.
            GetBody().SetAllFixturesSensor(true);
            FadeOut(0.5f);
        }
        public void OnObjectFadeOutComplete()
        {
            // It is moved to the waiting set before ScheduleNextIcicle runs, so the next pick is
            // made without this icicle.
            IceStage.MoveIcicleToWaiting(this);
            IceStage.ScheduleNextIcicle();
            ResetIcicle();

            ScheduleOnce((dt) => SetBackToActive(dt), RegenDelay);
        }

        public void ResetIcicle()
        {
            // Kinematic again so it hangs without gravity; Reset, Repeat and RefreshCurrentFrame
            // prepare the sprite animation for the next cycle.
            GetBody().MakeKinematic();
            Reset();
            ((SpriteFrameAnimation)SpriteContainer).Repeat();
            ((SpriteFrameAnimation)SpriteContainer).RefreshCurrentFrame();

            // Clearing both flags keeps CanBreak false until the next Fall.
            Broken = false;
            Falling = false;
        }

        public void SetBackToActive(float delta)
        {
            IceStage.MoveIcicleToActive(this);
            // Alone on the stage, no icicle was there to pick when this one faded out.
            if (GameLayer.Instance.Stage.Content.Icicles.Count == 1)
                IceStage.ScheduleNextIcicle();
        }
        #endregion
    }
}
