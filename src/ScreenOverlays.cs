/*
 * Base for overlay layers. It builds image paths under the ScreenOverlays folder and gets sprites
 * from the cache with its default settings.
 */
using System.IO;
using Cocos2D;


namespace Alien
{
    public class ScreenOverlays : CustomSceneLayer
    {
        protected const string ScreenOverlaysFolder = "ScreenOverlays";

        public static string GetImagePath(string image)
        {
            return Path.Combine(ScreenOverlaysFolder, image);
        }

        public CCSprite GetSpriteFromImage(string SpriteName)
        {
            return CacheManager.GetSpriteWithDefaults(SpriteName);
        }
    }
}
