/*
 * Base for sprite objects whose image is a frame animation loaded from a graphics folder. The
 * constructor stores the folder, frame interval, frame count and loop flag, and InitSprite later
 * uses them to build a SpriteFrameAnimation. It passes OnAnimationFinished as the end callback, so
 * subclasses react to the end of a play by overriding it. Removal happens in two steps: running
 * actions stop first, and then sprite and body are removed from a scheduled callback.
 */
using Cocos2D;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Box2D.Dynamics;


namespace Alien
{
    public abstract class AnimatedGameObject
        : SpriteObject
    {
        private string GraphicsFolder { get; set; }
        private float AnimationInterval { get; set; }
        private int FramesToAnimate { get; set; }
        private bool LoopAnimation { get; set; }

        protected virtual void OnAnimationFinished()
        {
        }

        public override string SpriteFileName
        {
            get { return imagespritename; }
            set { imagespritename = value; }
        }

        protected AnimatedGameObject(BodyType type, GameObjectParameters param,
            string graphicsfolder, float animInterval, int maxFrames, bool loopAnimation)
            : base(type, param)
        {
            this.GraphicsFolder = graphicsfolder;
            this.AnimationInterval = animInterval;
            this.FramesToAnimate = maxFrames;
            this.LoopAnimation = loopAnimation;
        }

        public override void AddImagesToCache()
        {
            CacheManager.AddPlistTexture(SpriteFileName, this.GraphicsFolder, RAMPriority.High, true, this.GetBodyType());
        }

        protected override void InitSprite(CCPoint pos, float scale, float opacity, bool flipX, float angle, int zOrder)
        {
            // OnAnimationFinished is handed over as the end-of-animation callback; overrides in
            // BreakableWall and GameCollectable hook in here.
            this.SpriteContainer = new SpriteFrameAnimation(this, SpriteFileName, GraphicsFolder,
                FramesToAnimate, AnimationInterval,
                pos, scale, opacity, flipX,
                angle, LoopAnimation, false, false,
                OnAnimationFinished);

            //Set the position.Ajust sprite's postion referencing box2d's position to make them be in sync.
            this.SetOffset(pos, angle);
            this.ZOrder = zOrder;
        }

        /// <summary>
        /// The float overload fits the scheduler's callback signature, so it can be passed to
        /// ScheduleOnce; both overloads skip the call when no sprite container exists yet.
        /// </summary>
        protected void StartAnimation(float delta)
        {
            if (this.SpriteContainer != null)
            {
                ((SpriteFrameAnimation)this.SpriteContainer).Repeat();
                ((SpriteFrameAnimation)this.SpriteContainer).StartAnimation();
            }

        }

        protected void StartAnimation()
        {
            if (this.SpriteContainer != null)
            {
                ((SpriteFrameAnimation)this.SpriteContainer).Repeat();
                ((SpriteFrameAnimation)this.SpriteContainer).StartAnimation();
            }

        }

        public void RemoveFromGame()
        {
            this.SpriteContainer.StopAllActions();

            // The sprite and body are removed from a scheduled callback 0.01 s later, not right
            // away.
            this.Schedule(this.RemoveItems, 0.01f);
        }

        public void RemoveItems(float delta)
        {
            this.RemoveSpriteAndBody();
        }
    }
}
