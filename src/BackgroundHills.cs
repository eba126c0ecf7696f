/*
 * Near background layer. It follows the target at half its offset and draws at the hills z order
 * with a 16-bit format that has one-bit alpha. On Level4 it is lowered by 70.
 */
using Cocos2D;

namespace Alien
{
    using Microsoft.Xna.Framework.Graphics;

    public class BackgroundHills : BackGroundLayer
    {
        public BackgroundHills(string spriteFile, float scale, int BackGroundCount, bool FlipAlternate) : base(spriteFile, scale, BackGroundCount, FlipAlternate) { }

        public override void OnMoveScreen(CCNode target)
        {
            base.OnMoveScreen(target);
            // Half the target's position gives the parallax; a target at (400, 100) puts the hills
            // at (200, 50).
            Position = new CCPoint(target.Position.X / 2f, target.Position.Y / 2f);
        }

        public override float GetSpriteSpaceAtBottom()
        {
            // This is read while the base constructor places the tiles, so the level must already
            // be set when the layer is built.
            switch (GameData.SharedData.PlayingLevel)
            {
                case LevelCollection.Level1: return 0;
                case LevelCollection.Level2: return 0;
                case LevelCollection.Level4: return -70;
                default: return 0;
            }
        }
        public override int GetZOrder()
        {
            return ZOrderHills;
        }

        public override SurfaceFormat GetSurfaceFormat()
        {
            return SurfaceFormat.Bgra5551;
        }
    }
}
