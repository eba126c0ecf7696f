/*
 * Runs a kinematic platform that travels between its start location and the initial location of a
 * linked stopper, with sounds and pauses around each trip. A character touching it registers it
 * with MachineStage. After that, MoveToStopper or MoveToInit must be called repeatedly. The first
 * call plays a start sound, and a call made inside the following 0.7 second window applies the
 * velocity. SetAtLocation ends a trip by stopping this body, its child and the sounds, and then
 * blocks CanMove for one second.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;

namespace Alien
{
    public class SensorMover : Mover
    {
        // time between each check
        const float CheckInterval = .0333f;
        /// <summary>
        /// Seconds for which CanMove stays false after SetAtLocation ends a trip.
        /// </summary>
        const float MovementTimeOut = 1;
        const float StartSoundPause = 0.7f;
        /// <summary>
        /// Per-axis tolerance used by AtStopper and AtInit; with 0.5, a body at (10.4, 5.2) counts
        /// as at (10, 5).
        /// </summary>
        const float DistanceVarience = 0.5f;
        const float RunSoundLengh = 3.705f;

        public bool MovingToStopper { get; set; }
        public bool MovingToInit { get; set; }
        public bool CanMove { get; set; }
        public bool StartSoundPlayed { get; set; }
        public bool CanPlayRunSound { get; set; }
        private int RunSound;
        public b2Fixture SensorFixture { get; set; }
        protected SensorMoverStop Stopper;
        
        
        public SensorMover(GameObjectParameters parameters)
            :base(BodyType.Mover, parameters)
        {
            MovingToStopper = false;
            MovingToInit = false;
            StartSoundPlayed = false;
            CanPlayRunSound = true;
            CanMove = true;
        }

        public SensorMover(BodyType bodytype, GameObjectParameters parameters)
            : base(bodytype, parameters)
        {
            MovingToStopper = false;
            MovingToInit = false;
            StartSoundPlayed = false;
            CanPlayRunSound = true;
            CanMove = true;
        }
        public virtual void SetStopper(SensorMoverStop stopper)
        {
            Stopper = stopper;
        }
        /// <summary>
        /// Places the body at its start, or at its offset from a parent, and then caches its first
        /// sensor fixture; the fixture is null if the body has no sensor.
        /// </summary>
        public override void OnAfterCreate()
        {
            GetBody().MoveBackToStart();
            SensorFixture = GetBody().GetSensorFixture();
        }
        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_kinematicBody;
        }
        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            base.OnImpactStart(listener, bodyNode, fixtureExternal, fixtureInternal);
            if (bodyNode.GameBodyType == BodyType.Character)
            {
                MachineStage.AddSensorMover(this, TouchingCharacter);
            }
        }
        public void PauseMovement(float HowLong)
        {
            CanMove = false;
            ScheduleOnce(UnpauseMovement, HowLong);
        }
        public void UnpauseMovement(float delta)
        {
            CanMove = true;
        }
        public void ResetPlaySound(float delta)
        {
            CanPlayRunSound = true;
        }
        bool StartPlaying = false;
        /// <summary>
        /// StartPlaying blocks repeat calls while the first start sound's 0.7 second timer is
        /// running, so the sound plays once per attempt.
        /// </summary>
        private void PlayStartMovingSound()
        {
            if (!StartPlaying)
            {
                GameSounds.SharedGameSounds.PlaySensorMoverStart();
                ScheduleOnce(SetStartSoundPlayedTrue, StartSoundPause);
                StartPlaying = true;
            }
        }
        /// <summary>
        /// Opens a 0.7 second window in which SensorStartMoving will apply velocity;
        /// SetStartSoundPlayedFalse closes the window if no move call arrives in time.
        /// </summary>
        public void SetStartSoundPlayedTrue(float delta)
        {
            StartSoundPlayed = true;
            StartPlaying = false;
            ScheduleOnce(SetStartSoundPlayedFalse, StartSoundPause);
        }
        public void SetStartSoundPlayedFalse(float delta)
        {
            StartSoundPlayed = false;
        }
        /// <summary>
        /// With PowerX of 1.5, GetVelocityModifier gives 3 toward the stopper and -3 back, and
        /// SetNewVelocity adds that value to the current velocity of this body and of its child
        /// body. Consuming StartSoundPlayed means the next trip needs a new start sound.
        /// </summary>
        private void SensorStartMoving(bool MoveToStopper)
        {
            if (StartSoundPlayed)
            {
                StartSoundPlayed = false;
                if (MoveToStopper)
                {
                    GetBody().SetNewVelocity(GetBody().GetVelocityModifier(false, false));
                    TouchingCharacter.GetBody().StopAllMotion();
                }
                else
                {
                    GetBody().SetNewVelocity(GetBody().GetVelocityModifier(true, false));
                }
                MovingToStopper = MoveToStopper;
                MovingToInit = !MoveToStopper;
                return;
            }
            PlayStartMovingSound();
        }
        /// <summary>
        /// Plays the run sound at most once every 3.705 seconds, and keeps its id so StopRunSound
        /// can stop it.
        /// </summary>
        public void PlayRunSound()
        {
            if(CanPlayRunSound)
            {
                RunSound = GameSounds.SharedGameSounds.PlaySensorMoverRun();
                CanPlayRunSound = false;
                ScheduleOnce(ResetPlaySound, RunSoundLengh);
            }
        }
        public virtual void WhenCharacterMovingOnPlatform()
        {

        }

        public void MoveToStopper()
        {
            SensorStartMoving(true);
        }
        public void MoveToInit()
        {
            SensorStartMoving(false);
        }
        /// <summary>
        /// Resolves and caches the child body named by ChildName and makes this body its parent, so
        /// that later GetObjectChild calls reuse the cached body.
        /// </summary>
        public override void OnStageStart()
        {
            GetBody().GetObjectChildBody();
        }
        public bool AtStopper()
        {
            return GetBody().AtLocation(Stopper.GetBody().InitialLocation, DistanceVarience);
        }
        public bool AtInit()
        {
            return GetBody().AtLocation(GetBody().InitialLocation, DistanceVarience);
        }
        public void StopRunSound()
        {
            // A RunSound of 0 is the field's default, so no stop is sent before a run sound has
            // been played.
            if (RunSound > 0)
            {
                GameSounds.SharedGameSounds.StopSoundEffect(RunSound);
            }
        }
        public void SetAtLocation()
        {
            GameSounds.SharedGameSounds.PlaySensorMoverEnd();
            GetBody().StopAllMotion();
            if (GetBody().GetObjectChild() != null)
            {
                GetBody().GetObjectChild().GetBody().StopAllMotion();
            }
            MovingToStopper = false;
            MovingToInit = false;
            PauseMovement(MovementTimeOut);
            if (AtStopper())
            {
                TouchingCharacter.GetBody().StopAllMotion();
            }
            StopRunSound();
        }

        
    }
}
