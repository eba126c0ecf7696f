/*
 * Breakable wall variant that only changes its sounds: an ice impact sound when hit, and on break
 * a medium or big ice break sound chosen by the Sound value from the base class.
 */
using Box2D.Dynamics;

namespace Alien
{
    public class BreakableIceWall : BreakableWall
    {
        #region Constructors
        public BreakableIceWall(GameObjectParameters parameters, int breakableGroup, int breakThreshold)
            : base(BodyType.BreakableIceWall, parameters, breakableGroup, breakThreshold)
        {
        }
        #endregion

        #region Overridden Methods
        protected override void PlayImpactSound()
        {
            GameSounds.SharedGameSounds.PlayIceImpactSound();
        }
        protected override void PlayBreakSound()
        {
            // Any other Sound value plays nothing on break.
            switch (Sound)
            {
                case ImpactSound.IceBreakMed:
                    GameSounds.SharedGameSounds.PlayIceBreakMedium();
                    break;
                case ImpactSound.IceBreakBig:
                    GameSounds.SharedGameSounds.PlayIceBreakBig();
                    break;
            }

        }
        #endregion
    }
}
