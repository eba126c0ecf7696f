/*
 * Builds paths for sprite sheets and numbered animation frames, and reads a frame's original size.
 * A plist name without an extension gets .plist appended, and a null folder leaves names
 * unqualified. Frame file names use four-digit zero-padded numbers, and GetSpriteFrameSize relies
 * on this to find frame 1 of a sheet.
 */
using System;
using Cocos2D;
using System.IO;

namespace Alien
{
    public static class SpriteAnimationHelper
    {
        public static string GetPListPath(string folder, string plist)
        {
            // For example, "walk" becomes "walk.plist", while a name that already has an extension
            // is kept as it is.
            if (string.IsNullOrEmpty(Path.GetExtension(plist)))
            {
                plist = plist + ".plist";
            }

            if (folder == null)
            {
                return plist;
            }
            return Path.Combine(folder, plist);
        }
        public static string GetPListPath(string plist)
        {
            return GetPListPath(null, plist);
        }

        public static string GetTexturePath(string folder, string filename)
        {
            if (folder == null)
            {
                return filename;
            }
            return Path.Combine(folder, filename);
        }
        public static string GetFilename(string spriteBaseName, int frameNum)
        {
            // Frame 7 of "walk" gives "walk_0007.png"; an out-of-range number makes GetFrameName
            // return null, which formats as empty and gives "walk_.png".
            return String.Format("{0}_{1}.png", spriteBaseName, GetFrameName(frameNum));
        }

        private static string GetFrameName(int frameNum)
        {
            // Only frames 1 to 999 are named; each branch pads to four digits.
            if (frameNum < 1 || frameNum > 999)
            {
                return null;
            }
            if (frameNum > 0 && frameNum < 10)
            {

                return "000" + frameNum;
            }
            if (frameNum >= 10 && frameNum < 100)
            {
                return "00" + frameNum;
            }
            if (frameNum >= 100 && frameNum <= 999)
            {
                return "0" + frameNum;
            }
            return null;
        }
        public static CCSize GetSpriteFrameSize(string spriteBaseFileName,string folder)
        {
            // This same folder-qualified plist path is the key used to look the frame up.
            var plist = GetPListPath(folder,spriteBaseFileName);

            // Load sprite frame to cache if required.
            CacheManager.AddPlistTexture(spriteBaseFileName, folder, RAMPriority.High, true, BodyType.None);

            var sprite = CacheManager.GetPListSpriteFrame(GetFilename(spriteBaseFileName,1), plist);

            // Zero size is returned when frame 1 is not in the cache.
            if (sprite == null)
            {
                return CCSize.Zero;
            }

            return sprite.OriginalSize;
        }

    }
    
}
