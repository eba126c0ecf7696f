/*
 * Abstract base for static animated objects that can break. Each one carries a group number and a
 * force threshold that subclasses compare against. Breaking plays the wood-impact sound by default
 * and starts the animation from the Ice folder once, without looping.
 */
namespace Alien
{
    public abstract class Breakable : AnimatedGameObject
    {
        public static int InvalidGroup;

        public bool Broken { get; protected set; }
        public int BreakableGroup { get; private set; }

        protected virtual void PlayBreakSound()
        {
            GameSounds.SharedGameSounds.PlayWoodImpactSound();
        }

        /// <summary>
        /// Subclasses compare the impact force against this; BreakableWall breaks only when the
        /// force is strictly greater.
        /// </summary>
        protected int BreakThreshold { get; set; }

        protected virtual void PlayBreakAnimation()
        {
            this.StartAnimation();
        }

        protected Breakable(BodyType bodyType, GameObjectParameters param, int breakableGroup, float AnimationInterval, int AnimationFrames)
            : base(bodyType, param, AssetFolder.Ice, AnimationInterval, AnimationFrames, false)
        {
            this.BreakableGroup = breakableGroup;
        }

        public override Box2D.Dynamics.b2BodyType Getb2BodyType()
        {
            return Box2D.Dynamics.b2BodyType.b2_staticBody;
        }
    }
}
