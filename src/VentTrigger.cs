/*
 * A vent that shows steam and plays a short burst sound every 0.375 seconds from stage start until
 * a character first touches it. That first contact stops the steam and the sound. If a Target has
 * been set, the contact also makes the target's body dynamic and, after one second, makes it
 * static again once it stops moving. The Triggered flag ensures this happens only once per vent.
 */
using System;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Collision;
using Box2D.Collision.Shapes;

namespace Alien
{
    /// <summary>
    /// Trigger vent that triggers target whem player touches it
    /// </summary>
    public class VentTrigger : Vent
    {
        #region Constants
        private const Single DropDelayTime = 1f;
        #endregion

        #region Properties
        private Boolean Triggered { get; set; }

        #region Target Stuff
        public String TargetName { get; set; }
        /// <summary>
        /// Not set by this class. When it is null, triggering only stops the steam and the sound.
        /// </summary>
        public SpriteObject Target { get; set; }
        #endregion Target Stuff
        #endregion Properties

        #region Methods
        protected override OnContactCharacter OnSetContactCharacterSelector()
        {
            return OnContactWithCharacter;
        }

        public override void OnStageStart()
        {
            StartSteamAnimation();
            Schedule(PlaySteamShortBurst, SteamShortSoundInterval);
        }

        public void PlaySteamShortBurst(float delta)
        {
            GameSounds.SharedGameSounds.PlaySteamShortSound();
        }

        public VentTrigger(GameObjectParameters param, String targetName, Single steamRotation)
            : base(BodyType.VolcanoVentTrigger, param, steamRotation)
        {
            TargetName = targetName;
        }

        private void OnContactWithCharacter(Character character)
        {
            if (!Triggered)
            {
                ScheduleOnce(OnTrigger, 0);
                // Set right away, so contacts that arrive before the zero-delay callback runs
                // schedule nothing further.
                Triggered = true;
            }
        }

        private void OnTrigger(float dt)
        {
            StopSteamAnimation();
            Unschedule(PlaySteamShortBurst);

            if (Target != null)
            {
                Target.GetBody().MakeDynamic();

                ScheduleOnce((float dt2) =>
                    {
                        // MakeStatic is handed over as a callback, to run only once the target
                        // reports that it is not moving.
                        Target.DoWhenNotMoving(Target.GetBody().MakeStatic);
                    }, DropDelayTime);
            }
        }
        #endregion Methods
    }
}
