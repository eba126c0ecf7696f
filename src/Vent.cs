/*
 * Abstract wall with a sensor fixture and a steam animation. Subclasses supply a handler through
 * OnSetContactCharacterSelector, and a character touching the sensor fixture invokes it.
 * SetSteamPosition needs SensorFixture, which OnAfterCreate fills in, so the steam is positioned
 * only if that has run before OnAfterAddSprite builds the animation. StartSteamAnimation and
 * StopSteamAnimation switch visibility and playback, guarded by a started flag so that repeated
 * calls do nothing.
 */
using System;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Collision.Shapes;
using Box2D.Collision;
using Box2D.Common;

namespace Alien
{
    /// <summary>
    /// Vent on the wall that activates when character touches it
    /// </summary>
    public abstract class Vent : Wall
    {
        #region Constants
        private const String SteamFolder = AssetFolder.Volcano;
        private const String SteamBaseName = "steam";
        private const Int32 SteamMaxFrame = 6;
        /// <summary>
        /// At 0.0625 seconds per frame, the six frames take 0.375 seconds, which matches
        /// SteamShortSoundInterval.
        /// </summary>
        private const Single SteamAnimationInterval = 0.0625f;

        protected const Single SteamShortSoundInterval = 0.375f;

        /// <summary>
        /// Signature of the handler that subclasses return from OnSetContactCharacterSelector.
        /// </summary>
        public delegate void OnContactCharacter(Character character);

        /// <summary>
        /// Bottom-centre anchor, so the bottom edge of the steam sits on the computed point.
        /// </summary>
        private static CCPoint SteamDefaultAnchorPoint
        {
            get
            {
                return new CCPoint(.5f, 0);
            }
        }
        #endregion

        #region Properties
        private OnContactCharacter Selector { get; set; }
        private Boolean SteamStarted { get; set; }
        private Single SteamRotation { get; set; }
        private SpriteAnimation Steam { get; set; }
        private b2Fixture SensorFixture { get; set; }
        #endregion

        #region Methods
        #region Override
        public override b2Filter GetFilter()
        {
            return new b2Filter()
            {
                categoryBits = 0x00000088,
                maskBits = 0x00000109
            };
        }

        public override Boolean IsSensor(Boolean isSensor)
        {
            return isSensor;
        }

        public override void OnAfterAddSprite()
        {
            InitSteamAnimation();
        }

        public override void OnAfterCreate()
        {
            SensorFixture = GetBody().GetSensorFixture();
            Selector = OnSetContactCharacterSelector();
        }

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            IHasBody hasBody = fixtureExternal.Body.UserData as IHasBody;
            Boolean isCharacter = (hasBody.GetBodyType() == BodyType.Character);
            // Selector stays null until OnAfterCreate runs, so any earlier contacts are ignored.
            if (isCharacter && fixtureInternal.IsSensor && Selector != null)
            {
                Selector((Character)hasBody);
            }
        }
        #endregion

        protected abstract OnContactCharacter OnSetContactCharacterSelector();

        protected Vent(BodyType type, GameObjectParameters param, Single steamRotation)
            : base(type, param)
        {
            SteamRotation = steamRotation;
        }

        #region Steam Animation
        private void InitSteamAnimation()
        {
            // Built at the zero position, non-looping and not yet started. Placement happens in
            // AddSteamAnimation.
            Steam = new SpriteFrameRepeatAnimation(SteamBaseName, SteamFolder, SteamMaxFrame, SteamAnimationInterval, CCPoint.Zero, false /*loop*/, false /*smallstart*/);

            AddSteamAnimation();
        }

        private void AddSteamAnimation()
        {
            if (Steam != null)
            {
                SetSteamPosition();
                // The z-order of -1 draws the steam behind the vent node itself.
                Steam.AddToParent(this, -1);
                SetSteamRotation();
            }
        }

        private void SetSteamRotation()
        {
            Steam.Rotation = SteamRotation;
        }

        private void SetSteamPosition()
        {
            if (SensorFixture != null)
            {
                b2PolygonShape shape = (b2PolygonShape)SensorFixture.Shape;

                // The centroid is in Box2D meters, and multiplying by PtmRatio converts it to
                // points. For example, a centroid x of 0.5 with a ratio of 32 would give 16.
                Single relativePosX = shape.Centroid.x * Constants.PtmRatio;
                Single relativePosY = shape.Centroid.y * Constants.PtmRatio;

                // Adding half the sprite's content size shifts the centre-based body coordinates
                // into coordinates measured from the node's corner, together with the sprite's
                // offset.
                relativePosX += (OffsetPosition.X + SpriteContainer.SpriteContentSize.Width / 2);
                relativePosY += (OffsetPosition.Y + SpriteContainer.SpriteContentSize.Height / 2);

                // The values are computed now but applied in a zero-delay callback, so the steam
                // keeps its zero position until the scheduler next runs.
                ScheduleOnce((float dt) =>
                {
                    Steam.PositionX = relativePosX;
                    Steam.PositionY = relativePosY;
                    Steam.AnchorPoint = SteamDefaultAnchorPoint;
                }, 0);
            }
        }
        #endregion

        #region Public Methods
        public void StartSteamAnimation()
        {
            // SteamStarted makes a repeated start do nothing until the animation has been stopped.
            if (Steam != null && !SteamStarted)
            {
                Steam.Visible = true;
                Steam.StartAnimation();
                SteamStarted = true;
            }
        }

        public void StopSteamAnimation()
        {
            if (Steam != null && SteamStarted)
            {
                Steam.Visible = false;
                Steam.Finish();
                SteamStarted = false;
            }
        }
        #endregion Public Methods
        #endregion
    }
}
