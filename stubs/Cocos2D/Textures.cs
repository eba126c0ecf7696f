// Stand-in for Cocos2D-XNA's textures and sprite frames and their caches: no art here, so each is a named blank placeholder.
using System.Collections.Generic;
using Microsoft.Xna.Framework.Graphics;

namespace Cocos2D
{
    public class CCTexture2D
    {
        /// <summary>The size every placeholder has.</summary>
        internal static readonly CCSize PlaceholderSize = new CCSize(64, 64);

        internal readonly string Name;

        internal CCTexture2D(string name)
        {
            Name = name;
        }

        public static SurfaceFormat DefaultAlphaPixelFormat { get; set; }

        public SurfaceFormat PixelFormat { get; set; }

        public CCSize ContentSize
        {
            // Every texture reports 64x64 here whatever its name; in Cocos2D-XNA, ContentSize is
            // the loaded image's size.
            get { return PlaceholderSize; }
        }
    }

    public class CCTextureCache
    {
        private static readonly CCTextureCache shared = new CCTextureCache();
        private readonly Dictionary<string, CCTexture2D> textures = new Dictionary<string, CCTexture2D>();

        public static CCTextureCache SharedTextureCache
        {
            get { return shared; }
        }

        /// <summary>The cached texture of that name, or a new blank one.</summary>
        public CCTexture2D AddImage(string fileName)
        {
            CCTexture2D texture;
            if (!textures.TryGetValue(fileName, out texture))
            {
                // No file is read, so any name gives a texture; Cocos2D-XNA loads the image from
                // content.
                texture = new CCTexture2D(fileName) { PixelFormat = CCTexture2D.DefaultAlphaPixelFormat };
                textures.Add(fileName, texture);
            }
            return texture;
        }

        public void RemoveTexture(CCTexture2D texture)
        {
            if (texture != null && textures.TryGetValue(texture.Name, out CCTexture2D cached) && cached == texture)
            {
                textures.Remove(texture.Name);
            }
        }

        /// <summary>Drops the textures that no node of a scene on the director's stack shows.</summary>
        public void RemoveUnusedTextures()
        {
            HashSet<CCTexture2D> used = new HashSet<CCTexture2D>();
            foreach (CCScene scene in CCDirector.SharedDirector.Scenes)
            {
                CollectTextures(scene, used);
            }
            foreach (KeyValuePair<string, CCTexture2D> pair in new List<KeyValuePair<string, CCTexture2D>>(textures))
            {
                if (!used.Contains(pair.Value))
                {
                    textures.Remove(pair.Key);
                }
            }
        }

        private static void CollectTextures(CCNode node, HashSet<CCTexture2D> used)
        {
            CCSprite sprite = node as CCSprite;
            if (sprite != null && sprite.Texture != null)
            {
                used.Add(sprite.Texture);
            }
            foreach (CCNode child in node.children)
            {
                CollectTextures(child, used);
            }
        }
    }

    public class CCSpriteFrame
    {
        internal readonly string Name;
        internal readonly CCTexture2D Texture;

        internal CCSpriteFrame(string name)
        {
            Name = name;
            Texture = new CCTexture2D(name);
        }

        public CCSize OriginalSize
        {
            // Fixed at 64x64, where Cocos2D-XNA gives the frame's original size from its sheet.
            get { return CCTexture2D.PlaceholderSize; }
        }
    }

    /// <summary>
    /// Sheets are only recorded: while none is loaded a frame lookup misses (null); once one is,
    /// any name gives a blank frame of that name.
    /// </summary>
    public class CCSpriteFrameCache
    {
        private static readonly CCSpriteFrameCache shared = new CCSpriteFrameCache();
        private readonly HashSet<string> sheets = new HashSet<string>();
        private readonly Dictionary<string, CCSpriteFrame> frames = new Dictionary<string, CCSpriteFrame>();

        public static CCSpriteFrameCache SharedSpriteFrameCache
        {
            get { return shared; }
        }

        public void AddSpriteFramesWithFile(string plist)
        {
            // The plist is only recorded, not read; Cocos2D-XNA parses it and adds its frames.
            sheets.Add(plist);
        }

        public void RemoveSpriteFramesFromFile(string plist)
        {
            sheets.Remove(plist);
        }

        public CCSpriteFrame SpriteFrameByName(string name)
        {
            if (sheets.Count == 0)
            {
                return null;
            }
            CCSpriteFrame frame;
            if (!frames.TryGetValue(name, out frame))
            {
                frame = new CCSpriteFrame(name);
                frames.Add(name, frame);
            }
            return frame;
        }
    }
}
