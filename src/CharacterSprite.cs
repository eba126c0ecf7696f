/*
 * Wraps a character's CCSprite in the CMCCNodeHolder base, supplying the sprite through the
 * overridden Sprite property and changing animation frames by setting the sprite's display frame.
 * An optional background animation is attached to the base node at z-order -1, so it sits below
 * children at z-order 0. Removing it marks the animation to be removed when finished, ends it and
 * drops the reference.
 */
using System;
using Cocos2D;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
    public class CharacterSprite : CMCCNodeHolder
    {
        #region Properties

        #region Sprite
        private CCSprite charsprite;
        protected override CCSprite Sprite
        {
            get
            {
                return charsprite;
            }
        }
        #endregion

        #region BackgroundAnimation
        private const Int32 ContentCharacterBgOrderZ = -1;

        public SpriteAnimation BackgroundAnimation { get; set; }

        public Boolean HasBackgroundAnimation
        {
            get
            {
                return BackgroundAnimation != null;
            }
        }
        #endregion

        #region ReorientationScheduling
        private Boolean FixRotationScheduled { get; set; }
        #endregion
        #endregion

        public CharacterSprite(CCNode node, CCSprite sprite, CCPoint pos, float scale, float opacity)
            : base(node, pos, scale, opacity, false, 0)
        {
            // Assigned before InitImageAttributes is called, so the Sprite property is no longer
            // null at that point.
            this.charsprite = sprite;
            InitImageAttributes();
        }

        public override void UpdateSpriteFrame(CCSpriteFrame pFrame)
        {
            Sprite.DisplayFrame = pFrame;
        }

        public void AddBackgroundAnimation(SpriteAnimation bgAnimation)
        {
            BackgroundAnimation = bgAnimation;
            BackgroundAnimation.AddToParent(BaseNode, ContentCharacterBgOrderZ);
        }

        public void RemoveBackgroundAnimation()
        {
            if (BackgroundAnimation != null)
            {
                BackgroundAnimation.RemoveWhenFinished = true;
                BackgroundAnimation.Finish();
                // Cleared here, so HasBackgroundAnimation reports false at once and a second call
                // does nothing.
                BackgroundAnimation = null;
            }
        }

        protected override CCSprite SetInititalSprite()
        {
            return new CCSprite();
        }
    }
}
