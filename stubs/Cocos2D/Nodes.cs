// Stand-in for Cocos2D-XNA's node kinds (no renderer): scene, layers, sprites, label, batch node, particle systems, menus.
using System;
using System.Collections.Generic;

namespace Cocos2D
{
    public class CCScene : CCNode
    {
        public CCScene()
        {
            IgnoreAnchorPointForPosition = true;
            AnchorPoint = new CCPoint(0.5f, 0.5f);
            ContentSize = CCDirector.SharedDirector.WinSize;
        }
    }

    public class CCLayer : CCNode
    {
        public CCLayer()
        {
            IgnoreAnchorPointForPosition = true;
            AnchorPoint = new CCPoint(0.5f, 0.5f);
            ContentSize = CCDirector.SharedDirector.WinSize;
        }

        /// <summary>While set, the director hands this layer the touches no menu item takes.</summary>
        public bool TouchEnabled { get; set; }

        public bool AccelerometerEnabled { get; set; }

        public virtual void TouchesBegan(List<CCTouch> touches)
        {
        }

        public virtual void TouchesEnded(List<CCTouch> touches)
        {
        }
    }

    /// <summary>
    /// Adds nothing to CCLayer in this stub, whereas the library's CCLayerColor fills its area with
    /// a colour.
    /// </summary>
    public class CCLayerColor : CCLayer
    {
    }

    public class CCSprite : CCNode
    {
        private CCTexture2D texture;

        public CCSprite()
        {
            AnchorPoint = new CCPoint(0.5f, 0.5f);
        }

        public CCSprite(CCTexture2D texture) : this()
        {
            InitWithTexture(texture);
        }

        public CCSprite(CCSpriteFrame frame) : this()
        {
            InitWithSpriteFrame(frame);
        }

        public CCSprite(string fileName) : this(CCTextureCache.SharedTextureCache.AddImage(fileName))
        {
        }

        /// <summary>The name of the frame shown, if the sprite shows one.</summary>
        internal string FrameName { get; private set; }

        public bool FlipX { get; set; }

        public CCPoint OffsetPosition { get; private set; }

        /// <summary>A sprite that had no size takes the new texture's.</summary>
        public CCTexture2D Texture
        {
            get { return texture; }
            set
            {
                texture = value;
                if (value != null && ContentSize.Width == 0 && ContentSize.Height == 0)
                {
                    ContentSize = value.ContentSize;
                }
            }
        }

        public CCSpriteFrame DisplayFrame
        {
            set { InitWithSpriteFrame(value); }
        }

        public bool InitWithTexture(CCTexture2D texture)
        {
            this.texture = texture;
            FrameName = null;
            ContentSize = texture != null ? texture.ContentSize : CCSize.Zero;
            return true;
        }

        public bool InitWithSpriteFrame(CCSpriteFrame frame)
        {
            texture = frame != null ? frame.Texture : null;
            FrameName = frame != null ? frame.Name : null;
            ContentSize = frame != null ? frame.OriginalSize : CCSize.Zero;
            return frame != null;
        }
    }

    public class CCLabel : CCNode
    {
        internal readonly string Text;

        /// <summary>No font here: the size is a guess of half the font size a letter.</summary>
        public CCLabel(string text, string fontName, float fontSize)
        {
            Text = text;
            AnchorPoint = new CCPoint(0.5f, 0.5f);
            ContentSize = new CCSize(text.Length * fontSize / 2, fontSize);
        }
    }

    public class CCSpriteBatchNode : CCNode
    {
        internal readonly CCTexture2D Texture;

        public CCSpriteBatchNode(string fileImage)
        {
            Texture = CCTextureCache.SharedTextureCache.AddImage(fileImage);
        }
    }

    /// <summary>
    /// Keeps its settings and draws nothing; with AutoRemoveOnFinish it leaves its parent once its
    /// Duration (when above 0) and the last particles' Life have passed.
    /// </summary>
    public class CCParticleSystem : CCNode
    {
        private float age;

        public CCParticleSystem()
        {
            Duration = -1;
        }

        public CCTexture2D Texture { get; set; }
        public CCEmitterMode EmitterMode { get; set; }
        public float Duration { get; set; }
        public float Life { get; set; }
        public int TotalParticles { get; set; }
        public CCPoint Gravity { get; set; }
        public CCColor4F StartColor { get; set; }
        public CCColor4F StartColorVar { get; set; }
        public CCColor4F EndColor { get; set; }
        public CCColor4F EndColorVar { get; set; }
        public float StartSpin { get; set; }
        public float EndSpin { get; set; }
        public float Speed { get; set; }
        public bool AutoRemoveOnFinish { get; set; }

        public override void OnEnter()
        {
            base.OnEnter();
            Schedule(Age);
        }

        private void Age(float dt)
        {
            age += dt;
            if (AutoRemoveOnFinish && Duration > 0 && age >= Duration + Life)
            {
                RemoveFromParentAndCleanup(true);
            }
        }
    }

    public class CCParticleExplosion : CCParticleSystem
    {
        public CCParticleExplosion()
        {
            Duration = 0.1f;
        }
    }

    /// <summary>Holds menu items; the director activates the item a touch begins and ends on.</summary>
    public class CCMenu : CCNode
    {
        public CCMenu(params CCMenuItem[] items)
        {
            CCSize win = CCDirector.SharedDirector.WinSize;
            IgnoreAnchorPointForPosition = true;
            AnchorPoint = new CCPoint(0.5f, 0.5f);
            ContentSize = win;
            Position = win.Center;
            foreach (CCMenuItem item in items)
            {
                AddChild(item, 0);
            }
        }

        /// <summary>Lines the items up in a row centred on the menu's origin.</summary>
        public void AlignItemsHorizontallyWithPadding(float padding)
        {
            float width = -padding;
            foreach (CCNode child in children)
            {
                width += child.ContentSize.Width * child.ScaleX + padding;
            }
            float x = -width / 2;
            foreach (CCNode child in children)
            {
                float w = child.ContentSize.Width * child.ScaleX;
                child.Position = new CCPoint(x + w / 2, 0);
                x += w + padding;
            }
        }
    }

    public class CCMenuItem : CCNode
    {
        private readonly Action<object> selector;
        private bool enabled = true;

        public CCMenuItem(Action<object> selector)
        {
            this.selector = selector;
            AnchorPoint = new CCPoint(0.5f, 0.5f);
        }

        internal bool IsSelected { get; private set; }

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                enabled = value;
                ShowState();
            }
        }

        public virtual void Selected()
        {
            IsSelected = true;
            ShowState();
        }

        public virtual void Unselected()
        {
            IsSelected = false;
            ShowState();
        }

        /// <summary>Calls the selector with this item as the sender.</summary>
        internal void Activate()
        {
            if (enabled && selector != null)
            {
                selector(this);
            }
        }

        internal virtual void ShowState()
        {
        }
    }

    public class CCMenuItemImage : CCMenuItem
    {
        private CCNode normalImage, selectedImage, disabledImage;

        public CCMenuItemImage(string normalImage, string selectedImage, Action<object> selector)
            : this(normalImage, selectedImage, null, selector)
        {
        }

        public CCMenuItemImage(string normalImage, string selectedImage, string disabledImage, Action<object> selector)
            : base(selector)
        {
            NormalImage = Sprite(normalImage);
            this.selectedImage = SetImage(null, Sprite(selectedImage));
            this.disabledImage = SetImage(null, Sprite(disabledImage));
            ShowState();
        }

        private static CCSprite Sprite(string fileName)
        {
            return fileName != null ? new CCSprite(fileName) : null;
        }

        /// <summary>The image shown normally; the item takes its size.</summary>
        public CCNode NormalImage
        {
            get { return normalImage; }
            set
            {
                if (value == normalImage)
                {
                    return;
                }
                normalImage = SetImage(normalImage, value);
                ContentSize = value != null ? value.ContentSize : CCSize.Zero;
                ShowState();
            }
        }

        private CCNode SetImage(CCNode old, CCNode image)
        {
            if (old != null)
            {
                RemoveChild(old, true);
            }
            if (image != null)
            {
                image.AnchorPoint = CCPoint.Zero;
                image.Position = CCPoint.Zero;
                AddChild(image, 0);
            }
            return image;
        }

        /// <summary>Shows the disabled or selected image when there is one for the state, else the normal one.</summary>
        internal override void ShowState()
        {
            bool showDisabled = !Enabled && disabledImage != null;
            bool showSelected = !showDisabled && IsSelected && selectedImage != null;
            if (normalImage != null)
            {
                normalImage.Visible = !showDisabled && !showSelected;
            }
            if (selectedImage != null)
            {
                selectedImage.Visible = showSelected;
            }
            if (disabledImage != null)
            {
                disabledImage.Visible = showDisabled;
            }
        }
    }
}
