/*
 * Collects the image names a layer needs, expands each frame-animation entry into sprite names,
 * and hands the combined list to CacheManager with the layer's RAM priority and change flag.
 * Subclasses supply names by adding to the lists passed to OnLoadSprites and OnLoadSpriteFrames.
 * LoadAssetsIntoCache caches them up front, and GetSpriteFromImage then requests sprites with the
 * same priority arguments. ClearTextureCacheOfLoadedSprites removes only the plain sprite names,
 * not the expanded frame names.
 */
using System.Collections.Generic;
using System.IO;
using Cocos2D;

namespace Alien
{
	public abstract class CacheManagedCCLayer : CustomSceneLayer
	{
		private List<string> LoadedSpriteNames = new List<string>();
		private Dictionary<string, int> LoadedSpriteFrameNames = new Dictionary<string, int>();

		public abstract RAMPriority GetLayerRAMPriority();

		public abstract bool GetCanChangeRAMPriority();

		public virtual List<string> OnLoadSprites(List<string> spriteNames)
		{
			return spriteNames;
		}

		public virtual Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
		{
			return spriteFrameNames;
		}

		protected void LoadAssetsIntoCache()
		{
			// The return values are ignored, so overrides must add to the passed list in place,
			// since the fields are what gets cached.
			OnLoadSprites(LoadedSpriteNames);
			OnLoadSpriteFrames(LoadedSpriteFrameNames);
			List<string> sprites = PrepareSpritesForCache(LoadedSpriteNames, LoadedSpriteFrameNames);
			CacheManager.AddTexture(sprites, GetLayerRAMPriority(), GetCanChangeRAMPriority(), BodyType.None, CacheManager.DefaultSurfaceFormat);
		}

		protected CCSprite GetSpriteFromImage(string spriteName)
		{
			return CacheManager.GetSpriteFromTexture(spriteName, GetLayerRAMPriority(), GetCanChangeRAMPriority(), BodyType.None, CacheManager.DefaultSurfaceFormat);
		}

		protected List<string> PrepareSpritesForCache(List<string> LoadSpriteNames, Dictionary<string, int> LoadSpriteFrameNames)
		{
			List<string> sprites = new List<string>();
			foreach (string spriteName in LoadSpriteNames)
			{
				sprites.Add(spriteName);
			}
			foreach (KeyValuePair<string, int> frame in LoadSpriteFrameNames)
			{
				// The base name and its int value are passed to CacheManager as given, and it
				// appends the resulting names to sprites.
				CacheManager.LoadSpriteAnimationIntoList(sprites, frame.Key, frame.Value);
			}
			return sprites;
		}

		public void ClearTextureCacheOfLoadedSprites()
		{
			CCLog.Log("ClearTextureCacheOfLoadedSprites()");
			CacheManager.RemoveFromCache(LoadedSpriteNames);
		}

		protected static string GetImagePath(string basefolder, string image)
		{
			return Path.Combine(basefolder, image);
		}
	}
}
