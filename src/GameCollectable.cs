/*
 * Base for static sensor pickups animated from the GameCollectable folder with four frames at 0.2
 * s, played once per run. Each time a play ends, OnAnimationFinished schedules a restart after a
 * random 3 to 5 seconds, so the pickup sparkles every few seconds. The filter lets only alien
 * fixtures touch it. The static AddImagesToCache caches a pickup's textures by file name before
 * any instance exists.
 */
using Box2D.Collision.Shapes;
using Cocos2D;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using System.IO;


using Box2D.Dynamics;


namespace Alien
{
    public abstract class GameCollectable : AnimatedGameObject
    {
        private const string Folder = "GameCollectable";
        private const int MaxFrames = 4;
        private const float AnimationInterval = 0.2f;
        /// <summary>
        /// The static overload has no instance to call GetPixelFormat on, so it uses this constant,
        /// which matches what GetPixelFormat returns.
        /// </summary>
        private const SurfaceFormat CollectableFormat = SurfaceFormat.Bgra32;

        /// <summary>
        /// Subclasses set this to ignore contacts after the first pickup.
        /// </summary>
        public bool Collected;

        protected GameCollectable(BodyType type, GameObjectParameters param)
            : base(type, param, Folder, AnimationInterval, MaxFrames, false)
        {

        }

        public override void AddImagesToCache()
        {
            CacheManager.AddPlistTexture(SpriteFileName, Folder, RAMPriority.High, false, GetPixelFormat(), this.GetBodyType());
        }

        public static void AddImagesToCache(string filename, BodyType type)
        {
            CacheManager.AddPlistTexture(filename, GameCollectable.Folder, RAMPriority.High, false,  GameCollectable.CollectableFormat, type);
        }

        /// <summary>
        /// The empty override means the base stage-start behaviour does not run for pickups;
        /// Crystal calls this and then sets its colours.
        /// </summary>
        public override void OnStageStart()
        {
        }

        // non static function, overide
        public override bool IsSensor(bool issensor)
        {
            return true;
        }

        // non static function, overide
        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_staticBody;
        }

        // non static funtion, overide
        public override SurfaceFormat GetPixelFormat()
        {
            return SurfaceFormat.Bgra32;
        }

        // non static overide
        public override b2Filter GetFilter()
        {
            return new b2Filter()
            {
                categoryBits = (ushort)CategoryBits.Item,
                maskBits = (ushort)CategoryBits.Alien
            };
        }

        // static function
        public static string GetImagePath(string image)
        {
            return Path.Combine(Folder, image);
        }
        protected override void OnAnimationFinished()
        {
            // Example: a random delay of 4.2 s passes, StartAnimation plays the four frames again,
            // and their end schedules the next restart, and so on for as long as the object stays
            // in the scene.
            base.ScheduleOnce(StartAnimation, CCRandom.GetRandomFloat(3, 5));
        }
    }
}
