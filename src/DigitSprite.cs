/*
 * Sprite showing one decimal digit or a slash, taken from a shared frame pack. The static
 * constructor loads the pack's frames into the shared cache once. The factories validate their
 * input and create sprites, and Update swaps the frame in place when the digit changes.
 */
using System;
using Cocos2D;

namespace Alien
{
    public class DigitSprite : CCSprite
    {
        const string FilenamePlist = "numbers_pack.plist";
        const string FilenameSlash = "slash.png";
        static readonly String[] FilenameDigits;

        public int PlaceDigit { get; set; }

        static DigitSprite()
        {
            FilenameDigits = new[] { "0.png", "1.png", "2.png", "3.png", "4.png", "5.png", "6.png", "7.png", "8.png", "9.png" };
            CCSpriteFrameCache.SharedSpriteFrameCache.AddSpriteFramesWithFile(FilenamePlist);
        }

        private static void CheckDigit(int placeDigit)
        {
            // Accepts 0 through 9 only; anything else, such as 10 or -1, throws ArgumentException.
            if (placeDigit < 0 || placeDigit > 9)
            {
                throw new ArgumentException("Not a digit: " + placeDigit);
            }
        }

        public static DigitSprite GetDigit(int placeDigit)
        {
            CheckDigit(placeDigit);
            return new DigitSprite(FilenameDigits[placeDigit], placeDigit);
        }

        public static DigitSprite GetSlash()
        {
            // The slash keeps PlaceDigit at its default of 0.
            return new DigitSprite(FilenameSlash);
        }

        private DigitSprite(String filename, int placeDigit)
            : base(filename)
        {
            PlaceDigit = placeDigit;
        }

        private DigitSprite(String filename)
            : base(filename)
        {
        }

        public void Update(int placeDigit)
        {
            CheckDigit(placeDigit);
            PlaceDigit = placeDigit;
            // Update(7) looks up the cached frame named 7.png, so the existing sprite is reused
            // rather than a new one created.
            DisplayFrame = CCSpriteFrameCache.SharedSpriteFrameCache.SpriteFrameByName(FilenameDigits[placeDigit]);
        }
    }
}
