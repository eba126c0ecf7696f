/*
 * Dynamic object with the SnowBall body type whose only custom behavior is playing the snow impact
 * sound when it hits something.
 */
using Box2D.Dynamics;

namespace Alien
{
    public class SnowBall : DynamicObject
    {
        #region Constructors
        public SnowBall(GameObjectParameters param) : base(BodyType.SnowBall, param)
        {
        }
        #endregion

        #region Overridden Methods
        protected override void PlayImpactSound()
        {
            GameSounds.SharedGameSounds.PlaySnowImpactSound();
        }
        #endregion
    }
}
