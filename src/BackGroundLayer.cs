/*
 * Base for a horizontally tiled background strip. The constructor lays bgCount copies of one
 * cached sprite side by side, optionally mirroring every other copy. Subclasses supply the
 * vertical spacing, draw order, texture format and their own parallax position in OnMoveScreen.
 */
using System;
using Cocos2D;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
    public abstract class BackGroundLayer : CCNode
    {
        public const int ZOrderHills = 50;
        public const int ZOrderSky = 0;

        #region Properties
        public BackGroundsCollection BGSprites { get; private set; }
        public String SpriteName { get; private set; }
        #endregion

        #region Overriding Methods
        public virtual void OnMoveScreen(CCNode target)
        {
            // Only the anchor is copied here; each subclass sets its position after calling this.
            this.AnchorPoint = target.AnchorPoint;
        }

        public abstract float GetSpriteSpaceAtBottom();
        public abstract int GetZOrder();
        public abstract SurfaceFormat GetSurfaceFormat();
        #endregion

        #region Constructors
        protected BackGroundLayer(String spriteName, float scale, int bgCount, bool flipAlternate)
        {
            CCLog.Log("Adding Background: " + spriteName);
            this.AnchorPoint = CCPoint.Zero;
            this.SpriteName = spriteName;
            var XStart = 0.0f;
            for (var i = 0; i < bgCount; i++)
            {
                // GetSurfaceFormat is abstract and is called from this constructor, so overrides
                // run before the subclass constructor body and must not depend on subclass fields.
                var sprite = CacheManager.GetSpriteFromTexture(spriteName, RAMPriority.High, true, BodyType.Wall, GetSurfaceFormat());
                sprite.ScaleX = scale;
                sprite.ScaleY = scale;
                if (sprite != null)
                {
                    // The first tile sits at its own width and each later tile adds its on-screen
                    // width; for example, a 100-wide tile at scale 2 gives X positions 100, 300
                    // and 500.
                    if (i == 0)
                    {
                        XStart = sprite.ContentSize.Width;
                    }
                    else
                    {
                        // Odd tiles take flipAlternate and even tiles stay unflipped, so
                        // neighbours mirror at their seams when it is true.
                        sprite.FlipX = (i % 2 == 0) ? false : flipAlternate;
                        XStart += sprite.WorldBoundingBox.Size.Width;
                    }

                    CCLog.Log("SpriteX: " + XStart);


                    sprite.Position = GetSpriteStartPosition(XStart, sprite);
                    AddChild(sprite);
                }
            }
            Position = new CCPoint(0, 0);
        }

        private CCPoint GetSpriteStartPosition(float XStart, CCSprite sprite)
        {
            // Y is the tile height plus the subclass's bottom spacing, so a negative spacing
            // lowers the whole strip.
            return new CCPoint(XStart, sprite.ContentSize.Height + GetSpriteSpaceAtBottom());
        }


        #endregion
    }
}
