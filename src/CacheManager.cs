/*
 * Keeps a static registry of loaded textures keyed by sprite name, each wrapped in a TextureHolder
 * that records its folder, whether it comes from a plist, its RAM priority and its body type.
 * Every load goes through the central AddTexture, which either loads a plain image through the
 * shared texture cache or registers a plist's frames and takes the texture from the plist's image.
 * When a load runs out of memory, AddTexture frees holders in escalating rounds and retries. The
 * list of plist paths stops the same frame file being loaded twice, and the removal methods
 * release textures or plist frames by name, priority or body type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;
using Box2D.Collision;
using Box2D.Common;
using Box2D.Dynamics;
using Box2D.Collision.Shapes;

namespace Alien
{
    public static class CacheManager
    {
        /// <summary>
        /// Plist paths whose frames have been handed to the sprite frame cache. Each load checks
        /// this list, so a file is read only once unless a reload is asked for.
        /// </summary>
        private static List<String> PlistTextureNames { get; set; }
        /// <summary>
        /// Holders keyed by sprite name. GetTexture and every clear method see only the textures
        /// recorded here.
        /// </summary>
        private static Dictionary<String, TextureHolder> TextureHolders { get; set; }
        private static CCTextureCache TextureCache { get; set; }
        private static CCSpriteFrameCache PlistTextureCache { get; set; }
        public static SurfaceFormat DefaultSurfaceFormat { get; set; }

        static CacheManager()
        {
            PlistTextureNames = new List<string>();
            TextureHolders = new Dictionary<String, TextureHolder>();
            TextureCache = CCTextureCache.SharedTextureCache;
            PlistTextureCache = CCSpriteFrameCache.SharedSpriteFrameCache;

            // A 16-bit format with one alpha bit, used by every overload that takes no format
            // argument.
            DefaultSurfaceFormat = SurfaceFormat.Bgra5551;
        }

        #region Texture
        #region Set
        /// <summary>
        /// Sets the priority on each named holder. Names with no holder are skipped, and nothing is
        /// loaded.
        /// </summary>
        public static void SetTexturePriority(List<String> SpriteNames, RAMPriority priority)
        {
            foreach (String Sprite in SpriteNames)
            {
                TextureHolder SpriteHolder = GetTextureHolder(Sprite);
                if (SpriteHolder != null)
                {
                    SpriteHolder.MemoryPriority = priority;
                }
            }
        }

        public static void DecreaseTexturePriority(List<String> SpriteName)
        {
            foreach (String Name in SpriteName)
            {
                DownGradeImage(Name);
            }
        }

        /// <summary>
        /// Each holder lowers its own priority through its DownGradeMemory.
        /// </summary>
        public static void DecreaseTexturePriority()
        {
            foreach (var pair in TextureHolders)
            {
                pair.Value.DownGradeMemory();
            }
        }

        public static void DownGradeImage(String SpriteName)
        {
            TextureHolder SpriteHolder = GetTextureHolder(SpriteName);
            if (SpriteHolder != null)
            {
                // A smaller number falls under a lower threshold in ClearAllTexturesByPriority, so
                // the holder is freed sooner.
                SpriteHolder.MemoryPriority = SpriteHolder.MemoryPriority - 1;
            }
        }
        #endregion Set
        #region Add
        /// <summary>
        /// Records the plist name once and loads its frames when the name is new or when
        /// shouldOverwrite asks for a reload. The name is used as given, with no folder joined.
        /// </summary>
        private static void AddPlistTexture(String plist, Boolean shouldOverwrite)
        {
            Boolean contains = PlistTextureNames.Contains(plist);
            Boolean shouldadd = (!contains || shouldOverwrite);

            if (!contains)
            {
                PlistTextureNames.Add(plist);
            }

            if (shouldadd)
            {
                PlistTextureCache.AddSpriteFramesWithFile(plist);
            }
        }

        /// <summary>
        /// The public plist overloads all route to AddTexture with animated set to true, so a
        /// holder is created and priority, body type and format apply. The shorter overloads fill
        /// in no folder, BodyType.None or DefaultSurfaceFormat.
        /// </summary>
        public static void AddPlistTexture(String plist, String folder, RAMPriority priority, Boolean priorityCanChange, SurfaceFormat surfaceformat, BodyType type)
        {
            AddTexture(plist, folder, true, priority, priorityCanChange, type, surfaceformat);
        }

        public static void AddPlistTexture(String plist, RAMPriority priority, Boolean priorityCanChange, SurfaceFormat surfaceformat, BodyType type)
        {
            AddTexture(plist, null, true, priority, priorityCanChange, type, surfaceformat);
        }

        public static void AddPlistTexture(String plist, String folder, RAMPriority priority, Boolean priorityCanChange, BodyType type)
        {
            AddTexture(plist, folder, true, priority, priorityCanChange, type, DefaultSurfaceFormat);
        }

        public static void AddPlistTexture(String plist, RAMPriority priority, Boolean priorityCanChange, BodyType type)
        {
            AddTexture(plist, null, true, priority, priorityCanChange, type, DefaultSurfaceFormat);
        }

        public static void AddPlistTexture(String plist, String folder, RAMPriority priority, Boolean priorityCanChange)
        {
            AddTexture(plist, folder, true, priority, priorityCanChange, BodyType.None, DefaultSurfaceFormat);
        }

        /// <summary>
        /// Frames only, with no holder, so no clear by body type or priority drops them.
        /// </summary>
        public static void AddPlistTexture(String plist)
        {
            AddPListAnimation(plist, null, false);
        }

        /// <summary>
        /// Builds the full plist path from the folder and the name before loading, unlike the
        /// two-argument overload.
        /// </summary>
        private static void AddPlistTexture(String plist, String folder, Boolean shouldOverwrite)
        {
            String pListPath = SpriteAnimationHelper.GetPListPath(folder, plist);
            AddSpriteFramesFromFile(pListPath, shouldOverwrite);
        }

        /// <summary>
        /// Returns a sprite for a registered texture. When no holder exists, it first loads and
        /// registers the image as a still picture with the given priority, body type and format,
        /// and only that path writes to the log.
        /// </summary>
        public static CCSprite GetSpriteFromTexture(String spriteName, RAMPriority priority, Boolean canchangeoriority, BodyType type, SurfaceFormat format)
        {
            CCTexture2D texture = GetTexture(spriteName);

            if (texture != null)
            {
                return new CCSprite(texture);
            }

            AddTexture(spriteName, priority, canchangeoriority, type, format);

            Logger.Print("CacheManager", "Sprite name: " + spriteName);

            return new CCSprite(GetTexture(spriteName));
        }

        /// <summary>
        /// Only looks up a texture that is already registered. This overload never loads one.
        /// </summary>
        public static CCSprite GetSpriteFromTexture(String SpriteName, RAMPriority priority, Boolean canchangeoriority)
        {
            CCTexture2D texture = GetTexture(SpriteName);

            return new CCSprite(texture);
        }

        public static void AddTexture(List<String> spriteNames, RAMPriority priority, Boolean canchangeoriority, BodyType type, SurfaceFormat format)
        {
            foreach (String SpriteName in spriteNames)
            {
                AddTexture(SpriteName, priority, canchangeoriority, type, format);
            }
        }
        /// <summary>
        /// Plain image loads pass an empty folder and animated set to false.
        /// </summary>
        public static void AddTexture(String spriteName, RAMPriority priority, Boolean canchangeoriority, BodyType type, SurfaceFormat format)
        {
            AddTexture(spriteName, "", false, priority, canchangeoriority, type, format);
        }

        public static void AddTexture(String spriteName, RAMPriority priority, Boolean canchangeoriority, BodyType type)
        {
            AddTexture(spriteName, "", false, priority, canchangeoriority, type, DefaultSurfaceFormat);
        }

        public static void AddTexture(String spriteName, String pListFolder, Boolean IsAnimated, RAMPriority priority, Boolean canchangeoriority, BodyType bodytype)
        {
            AddTexture(spriteName, pListFolder, IsAnimated, priority, canchangeoriority, bodytype, DefaultSurfaceFormat);
        }

        public static void AddTexture(String spriteName, RAMPriority priority, Boolean canchangeoriority)
        {
            AddTexture(spriteName, "" /*pListFolder*/, false /*IsAnimated*/, priority, canchangeoriority, BodyType.None, DefaultSurfaceFormat);
        }

        /// <summary>
        /// Defaults are Medium priority, canchangeoriority false, BodyType.None and the default
        /// surface format.
        /// </summary>
        public static void AddTexture(String spriteName)
        {
            AddTexture(spriteName, RAMPriority.Medium, false, BodyType.None, DefaultSurfaceFormat);
        }

        /// <summary>
        /// Central loader. A new name is loaded once. For a name that is already registered, only
        /// the priority is replaced, so the format, body type and folder from the first load are
        /// kept. ClearRound counts memory-recovery attempts, and outside callers leave it at 0.
        /// </summary>
        public static void AddTexture(String spriteName, String folder, Boolean animated, RAMPriority priority, Boolean canchangeoriority, BodyType type, SurfaceFormat format, Int32 ClearRound = 0)
        {
            try
            {
                TextureHolder SpriteHolder = GetTextureHolder(spriteName);
                if (SpriteHolder == null)
                {
                    CCTexture2D texture;

                    // Animated path: registers the plist frames, then builds a temporary sprite
                    // from the atlas image path to obtain its texture.
                    if (animated)
                    {
                        AddPListAnimation(spriteName, folder, false);
                        texture = new CCSprite(SpriteAnimationHelper.GetTexturePath(folder, spriteName)).Texture;
                    }
                    else
                    {
                        // Still-image path: the shared texture cache loads or returns the image
                        // file named by spriteName.
                        texture = TextureCache.AddImage(spriteName);
                    }

                    // When no texture comes back, nothing is registered, so a later call tries the
                    // load again.
                    if (texture != null)
                    {
                        texture.PixelFormat = format;

                        // Add cannot hit a duplicate key here, because the lookup above found no
                        // holder for this name.
                        TextureHolders.Add(spriteName, new TextureHolder(spriteName, folder, animated, priority, canchangeoriority, texture, type));
                    }
                }
                else
                {
                    // Requesting an existing name again only changes its priority. For example, a
                    // Low texture requested again with Medium becomes Medium.
                    SpriteHolder.MemoryPriority = priority;
                }
            }
            catch (InsufficientMemoryException)
            {
                // Once every holder has been dropped, a load that still fails is given up and the
                // texture stays unloaded.
                if (ClearRound > 2)
                {
                    return;
                }
                // Round 0 frees Low, round 1 frees up to Medium, round 2 drops every holder and
                // lets the texture cache free unused textures.
                switch (ClearRound)
                {
                    case 0:
                        ClearAllTexturesByPriority(RAMPriority.Low);
                        break;
                    case 1:
                        ClearAllTexturesByPriority(RAMPriority.Medium);
                        break;
                    default:
                        // Every holder is released and forgotten, so its plist frames go too.
                        RemoveFromCache(TextureHolders.Keys.ToList());
                        TextureCache.RemoveUnusedTextures();
                        break;
                }

                // Trace of repeated failures: the first failure clears Low and the round becomes
                // 1; the second clears up to Medium and it becomes 2; the third drops every holder
                // and it becomes 3; a fourth failure sees 3 > 2 and returns.
                ClearRound++;

                // This runs after every round, so even round 0 frees Medium as well as Low before
                // the retry.
                ClearForLowMemory();
                // Recursion with a higher round, at most three retries.
                AddTexture(spriteName, folder, animated, priority, canchangeoriority, type, format, ClearRound);
            }
        }

        /// <summary>
        /// Shortcut that loads with the default parameters if needed and returns the sprite.
        /// </summary>
        public static CCSprite GetSpriteWithDefaults(String spriteName)
        {
            return GetSpriteFromTexture(spriteName, RAMPriority.Medium, false, BodyType.None, DefaultSurfaceFormat);
        }

        public static CCSprite GetSpriteFromTexture(String spriteName)
        {
            return GetSpriteWithDefaults(spriteName);
        }
        #endregion Add
        #endregion Texture

        #region PList
        #region MyPList
        /// <summary>
        /// Loads a plist into the shared frame cache once per path, or again when overrideLoad is
        /// set.
        /// </summary>
        private static void AddSpriteFramesFromFile(String pListName/*With Path*/, Boolean overrideLoad)
        {
            Boolean Add = false;
            if (!PlistTextureNames.Contains(pListName))
            {
                PlistTextureNames.Add(pListName);
                Add = true;
            }
            if (Add || overrideLoad)
            {
                CCSpriteFrameCache.SharedSpriteFrameCache.AddSpriteFramesWithFile(pListName);
            }
        }

        /// <summary>
        /// Used as the lookup fallback for frames. The plist name goes straight through as the
        /// path, with no folder joined and no reload.
        /// </summary>
        private static void AddPListAnimation(string pListPath, string frameFilename)
        {
            AddSpriteFramesFromFile(pListPath, false);
        }

        /// <summary>
        /// Joins the folder and name into the same path that RemovePList(name, folder) builds, so
        /// loading and removal match the same list entry.
        /// </summary>
        private static void AddPListAnimation(String pListPath, String pListFolder, Boolean overrideLoad)
        {
            String pListFile = SpriteAnimationHelper.GetPListPath(pListFolder, pListPath);
            AddSpriteFramesFromFile(pListFile, overrideLoad);
        }

        /// <summary>
        /// Forgets the path so that a later add reloads it, and removes its frames from the shared
        /// cache.
        /// </summary>
        public static void RemovePList(String pList)
        {
            PlistTextureNames.Remove(pList);
            CCSpriteFrameCache.SharedSpriteFrameCache.RemoveSpriteFramesFromFile(pList);
        }

        public static void RemovePList(String pListName, String folder)
        {
            RemovePList(SpriteAnimationHelper.GetPListPath(folder, pListName));
        }
        #endregion MyPList

        #region Handling Plist Textures
        public static CCSpriteFrame GetPListSpriteFrame(String frameFilename, String PList)//Plist name without "plist"
        {
            return GetPListSpriteFrame(frameFilename, PList, false);
        }

        /// <summary>
        /// Looks a frame up by name and appends .png when the name has no extension, so "idle"
        /// becomes "idle.png". On a miss it loads the plist once and looks again. The second flag
        /// stops any further retry, so a frame that is still missing comes back null.
        /// </summary>
        public static CCSpriteFrame GetPListSpriteFrame(String frameFilename, String PList, Boolean second)
        {
            String extension = System.IO.Path.GetExtension(frameFilename);
            if (String.IsNullOrEmpty(extension))
            {
                frameFilename += ".png";
            }

            CCSpriteFrame frame = CCSpriteFrameCache.SharedSpriteFrameCache.SpriteFrameByName(frameFilename);
            if (frame == null && !second)
            {
                AddPListAnimation(PList, frameFilename);
                return GetPListSpriteFrame(frameFilename, PList, true);
            }
            return frame;
        }

        public static CCSprite GetSpriteFromPListFrame(String framename, String plistName)
        {
            CCSpriteFrame frame = GetPListSpriteFrame(framename, plistName);
            return new CCSprite(frame);
        }

        /// <summary>
        /// Appends numOfFrames names built by SpriteAnimationHelper.GetFilename with indices
        /// starting at 1. For example, 3 frames give indices 1, 2 and 3. Zero or fewer frames add
        /// nothing.
        /// </summary>
        public static void LoadSpriteAnimationIntoList(List<String> LoadSpriteNames, String spriteBaseName, Int32 numOfFrames)
        {
            for (Int32 i = 0; i < numOfFrames; i++)
            {
                LoadSpriteNames.Add(SpriteAnimationHelper.GetFilename(spriteBaseName, i + 1));
            }
        }
        #endregion Handling Plist Textures
        #endregion PList

        #region Remove Objects
        public static void ClearAllTexturesByBodyType(BodyType type)
        {
            // Names are gathered first and removed afterwards, because the dictionary cannot be
            // changed while it is being enumerated.
            List<String> ToRemove = new List<String>();

            foreach (var o in TextureHolders)
            {
                if (o.Value.TextureBodyType == type)
                {
                    ToRemove.Add(o.Key);
                }
            }

            // Names are passed here, so the entries leave TextureHolders with their textures and a
            // later add loads them again.
            RemoveFromCache(ToRemove);
        }

        /// <summary>
        /// Frees every holder whose priority number is at or below the given one. Medium therefore
        /// also takes Low whenever Low has the smaller value.
        /// </summary>
        public static void ClearAllTexturesByPriority(RAMPriority Priority)
        {
            List<String> ToRemove = new List<String>();

            foreach (KeyValuePair<String, TextureHolder> pair in TextureHolders)
            {
                if ((Int32)pair.Value.MemoryPriority <= (Int32)Priority)
                {
                    ToRemove.Add(pair.Key);
                }
            }

            RemoveFromCache(ToRemove);
        }

        public static void ClearForPause()
        {
            ClearAllTexturesByPriority(RAMPriority.Low);
        }

        public static void ClearForLowMemory()
        {
            ClearAllTexturesByPriority(RAMPriority.Low);
            ClearAllTexturesByPriority(RAMPriority.Medium);
        }

        /// <summary>
        /// Releases the level-specific body types listed below. Holders with other body types, such
        /// as BodyType.None, survive into the next level. When a game layer exists, the batch draw
        /// layer's current texture is cleared first.
        /// </summary>
        public static void ClearForNextLevel()
        {
            if (GameLayer.Instance != null)
            {
                GameLayer.Instance.Stage.Content.BatchDrawLayer.ClearCurrentTexture();
            }
            ClearAllTexturesByBodyType(BodyType.Wall);
            ClearAllTexturesByBodyType(BodyType.Hitter);
            ClearAllTexturesByBodyType(BodyType.Mover);
            ClearAllTexturesByBodyType(BodyType.Rock);
            ClearAllTexturesByBodyType(BodyType.SnowBall);
            ClearAllTexturesByBodyType(BodyType.BreakableIceWall);
            ClearAllTexturesByBodyType(BodyType.BreakableWallPiece);
            ClearAllTexturesByBodyType(BodyType.BreakableIcicle);
            ClearAllTexturesByBodyType(BodyType.Icicle);
            ClearAllTexturesByBodyType(BodyType.IcicleRoof);
        }

        public static void RemoveFromCache(List<String> SpriteName)
        {
            foreach (String name in SpriteName)
            {
                RemoveFromCache(name);
            }
        }

        /// <summary>
        /// Releases each holder's texture or frames but, unlike the name-based overload, leaves the
        /// entries in TextureHolders.
        /// </summary>
        public static void RemoveFromCache(List<TextureHolder> SpriteName)
        {
            foreach (TextureHolder Sprite in SpriteName)
            {
                RemoveFromCache(Sprite);
            }
        }

        /// <summary>
        /// Releases the holder's resources if the name is registered, then removes the name. An
        /// unknown name changes nothing.
        /// </summary>
        public static void RemoveFromCache(String SpriteName)
        {
            TextureHolder Sprite = GetTextureHolder(SpriteName);
            if (Sprite != null)
            {
                RemoveFromCache(Sprite);
            }


            TextureHolders.Remove(SpriteName);
        }

        /// <summary>
        /// Plist-based holders drop their frame file from the frame cache using the same name and
        /// folder given at load. Still images are removed from the texture cache.
        /// </summary>
        private static void RemoveFromCache(TextureHolder SpriteCache)
        {
            if (SpriteCache.IsAnimatedFrame)
            {
                RemovePList(SpriteCache.SpriteName, SpriteCache.FolderName);
            }
            else
            {
                TextureCache.RemoveTexture(SpriteCache.Texture);
            }
        }
        #endregion Remove Object

        private static TextureHolder GetTextureHolder(String SpriteName)
        {
            TextureHolder holder = null;
            TextureHolders.TryGetValue(SpriteName, out holder);
            return holder;
        }

        /// <summary>
        /// Same lookup as GetTextureHolder, but returns the texture. The result is null when the
        /// name was never registered or has since been cleared.
        /// </summary>
        public static CCTexture2D GetTexture(String spriteName)
        {
            TextureHolder holder = null;
            TextureHolders.TryGetValue(spriteName, out holder);

            if (holder != null)
            {
                return holder.Texture;
            }

            return null;
        }

        #region Old
        /// <summary>
        /// Same effect as RemoveFromCache with a list of names.
        /// </summary>
        public static void ClearTexturesFromCacheByNames(List<String> SpriteNames)
        {
            foreach (String spriteName in SpriteNames)
            {
                RemoveFromCache(spriteName);
            }
        }
        #endregion Old
    }
}
