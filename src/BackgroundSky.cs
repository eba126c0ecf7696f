/*
 * Far background layer. It moves at a fifth of the target's X and about a third of its Y, and
 * draws beneath the hills using an opaque 16-bit format. On Level1 and Level2 it sits 200 higher.
 */
using Cocos2D;

namespace Alien
{
    using Microsoft.Xna.Framework.Graphics;

    public class BackgroundSky : BackGroundLayer
    {
        public BackgroundSky(string spriteFile, float scale, int BackGroundCount, bool FlipAlternate) : base(spriteFile, scale, BackGroundCount, FlipAlternate) { }

        public override void OnMoveScreen(CCNode Target)
        {
            base.OnMoveScreen(Target);
            // A target at (400, 320) gives (80, 100), which is slower than the hills and makes the
            // sky read as farther away.
            Position = new CCPoint(Target.Position.X / 5f, Target.Position.Y / 3.2f);
        }

        public override float GetSpriteSpaceAtBottom()
        {
            switch (GameData.SharedData.PlayingLevel)
            {
                case LevelCollection.Level1: return 200;
                case LevelCollection.Level2: return 200;
                case LevelCollection.Level4: return 0;
                default: return 0;
            }
        }

        public override int GetZOrder()
        {
            return ZOrderSky;
        }

        public override SurfaceFormat GetSurfaceFormat()
        {
            return SurfaceFormat.Bgr565;
        }

    }
}
