/*
 * Dynamic object that plays the rock hit sound on impact; it passes BodyType.SnowBall to the base
 * constructor.
 */
namespace Alien
{
    using Box2D.Dynamics;

    public class Rock : DynamicObject
    {
        #region Constructors
        public Rock(GameObjectParameters param) : base(BodyType.SnowBall, param)
        {
        }
        #endregion

        #region Overridden Methods
        protected override void PlayImpactSound()
        {
            GameSounds.SharedGameSounds.PlayRockHitSound();
        }
        #endregion
    }
}
