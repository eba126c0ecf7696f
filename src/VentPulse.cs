/*
 * A vent whose contact handler pushes a touching character with an impulse built from a direction
 * and a power, then blocks further pulses during a cool-down. The pulse runs in a zero-delay
 * callback that also shows steam for half a second and plays a sound. PulseScheduled stops a
 * second contact in the same frame from queuing another pulse, and the cool-down counter starts
 * only after the pulse has fired.
 */
using System;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Collision;
using Box2D.Collision.Shapes;
using Box2D.Common;

namespace Alien
{
    /// <summary>
    /// Pulse vent that periodically applies pulse on character
    /// </summary>
    public class VentPulse : Vent
    {
        #region Constants
        public enum Direction
        {
            Left, Right, None
        }
        public struct Power
        {
            public Single X;
            public Single Y;
        }

        private const Single SteamDuration = .5f;//Seconds
        private const Single CoolDownDuration = 2f;//Seconds
        #endregion 

        #region Properties
        /// <summary>
        /// Gives the sign of the horizontal impulse: Left is -1 and Right is 1. None gives 0, so
        /// only the vertical part is applied.
        /// </summary>
        private Int32 PulseDirectionInt
        {
            get
            {
                switch (PulseDirection)
                {
                    case Direction.Left:
                        return -1;
                    case Direction.Right:
                        return 1;
                    default:
                        return 0;
                }
            }
        }
        private Direction PulseDirection { get; set; }
        /// <summary>
        /// X is the horizontal magnitude before the sign is applied. Y is used as given.
        /// </summary>
        private Power PulsePower { get; set; }
        
        private Boolean PulseScheduled { get; set; }
        
        #region Cool down
        private Boolean CoolDownScheduled { get; set; }
        private Single CurrentCoolDown { get; set; }
        private Boolean CoolingDown
        {
            get
            {
                return CoolDownScheduled;
            }
        }
        #endregion Cool down
        #endregion Properties

        #region Methods
        protected override OnContactCharacter OnSetContactCharacterSelector()
        {
            return OnContactWithCharacter;
        }

        public VentPulse(GameObjectParameters param, Direction direction, Power power, Single steamRotation)
            :base(BodyType.VolcanoVentPulse, param, steamRotation)
        {
            PulseDirection = direction;
            PulsePower = power;
        }

        private void OnContactWithCharacter(Character character)
        {
            if (!CoolingDown)
            {
                SchedulePulse(character);
            }
        }

        private void SchedulePulse(Character character)
        {
            if (!PulseScheduled)
            {
                // The character captured here is the one pulsed, even if others touch the vent
                // before the callback runs.
                base.ScheduleOnce((float dt) =>
                    {
                        ApplySteamAnimation();
                        ApplyPulse(character);
                        GameSounds.SharedGameSounds.PlaySteamSound();
                        PulseScheduled = false;
                        // The cool-down begins only after the pulse, so CoolingDown is false
                        // between the contact and the pulse; PulseScheduled covers that gap.
                        ScheduleCoolDown();
                    }, 0);
                PulseScheduled = true;
            }
        }

        #region Steam Animation
        private void ApplySteamAnimation()
        {
            StartSteamAnimation();

            // The steam stops 0.5 seconds later, independently of the cool-down.
            ScheduleOnce((float dt) =>
                {
                    StopSteamAnimation();
                }, SteamDuration);
        }
        #endregion Steam Animation

        #region Pulse
        private void ApplyPulse(Character character)
        {
            GameBody charBody = character.GetBody();
            // For example, Left with a power of (3, 5) gives an impulse of (-3, 5), applied at the
            // body's centre.
            b2Vec2 pulseVector = new b2Vec2(PulseDirectionInt * PulsePower.X, PulsePower.Y);
            charBody.ApplyLinearImpulse(pulseVector, charBody.WorldCenter);
        }
        #endregion Pulse

        #region Cool down
        private void ScheduleCoolDown()
        {
            if (!CoolDownScheduled)
            {
                // An interval of 0 runs the delegate every frame, adding up the frame times.
                Schedule(CoolDownActionDelegate, 0);
                CoolDownScheduled = true;
            }
        }

        private void CoolDownActionDelegate(float dt)
        {
            CurrentCoolDown += dt;
            // The check is strictly greater than 2 seconds. At 60 frames per second, about 121
            // frames pass before pulses are allowed again. The counter then resets to 0 for the
            // next cycle.
            if (CurrentCoolDown > CoolDownDuration)
            {
                Unschedule(CoolDownActionDelegate);
                CoolDownScheduled = false;
                CurrentCoolDown = 0;
            }
        }
        #endregion Cool down
        #endregion Methods
    }
}
