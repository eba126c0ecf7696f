/*
 * Node that shows a whole number from 0 to 10000 as a row of DigitSprite children laid out around
 * a centre point. The factory methods build the digit sprites. The private constructor then
 * rebuilds Number from them and takes the first sprite's size and scale as those of every digit.
 * Update recomputes the digits and adds or removes sprites until their count matches, keeping the
 * last digit's position where it was, then sets each sprite's digit. Setting CenterX, CenterY or
 * DigitScale lays all the sprites out again.
 */
using System;
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class NumberSprite : CCNode
	{
        private const int BaseTen = 10;

        private const float AnimationDuration = 0.2f;
        private const float AnimationDurationUnit = 0.1f;

        /// <summary>
        /// Place values from units to ten-thousands. The last entry is also the largest number
        /// CheckNumber accepts.
        /// </summary>
        private static readonly int[] DecimalPlacesTenThousand = { 1, 10, 100, 1000, 10000 };

        private delegate void NumberEvaluationHandler(int placeDigit, int placeVal);

        public static NumberSprite GetNumberWithOneDigit(int num)
        {
            var sprites = new List<DigitSprite>();
            sprites.Add(DigitSprite.GetDigit(num));

            return new NumberSprite(sprites);
        }

        public static NumberSprite GetSlash()
        {
            var sprites = new List<DigitSprite>();
            sprites.Add(DigitSprite.GetSlash());

            return new NumberSprite(sprites);
        }

        /// <summary>
        /// Builds one sprite per significant digit, most significant first, so the result has one
        /// to five sprites; five only for 10000.
        /// </summary>
        public static NumberSprite GetNumberWithFourDigits(int num)
        {
            var sprites = new List<DigitSprite>();
            var digits = EvaluateNewNumber(num);

            foreach(int placeDigit in digits)
            {
                sprites.Add(DigitSprite.GetDigit(placeDigit));
            }

            return new NumberSprite(sprites);
        }

        /// <summary>
        /// Splits num into digits without leading zeros, most significant first. For 305, the 10000
        /// and 1000 places give 0 and are skipped. Then come 3, then 0 (kept because a digit was
        /// already added), then 5, giving [3, 0, 5]. Zero alone gives [0].
        /// </summary>
        private static List<int> EvaluateNewNumber(int num)
        {
            CheckNumber(num);

            var digits = new List<int>();

            var firstZeroToEvaluate = true;
            if (num == 0)
            {
                digits.Add(num);
            }
            else
            {
                for (int placeIndex = DecimalPlacesTenThousand.Length - 1; placeIndex >= 0; placeIndex--)
                {
                    int placeVal = DecimalPlacesTenThousand[placeIndex];

                    int placeDigit = num / placeVal;
                    if (placeDigit > 0 || (placeDigit == 0 && !firstZeroToEvaluate))
                    {
                        digits.Add(placeDigit);
                        firstZeroToEvaluate = false;
                    }
                    // Removes the digit just read so that the next, smaller place sees only the
                    // remainder.
                    num -= placeDigit * placeVal;
                }
            }

            return digits;
        }

        private static void CheckNumber(int num)
        {
            // Accepts 0 to 10000 inclusive; anything else throws ArgumentException.
            if (num < 0 ||
                num > DecimalPlacesTenThousand[DecimalPlacesTenThousand.Length - 1])
            {
                throw new ArgumentException("Unsupported number : " + num);
            }
        }

        private NumberSprite(List<DigitSprite> digitSprites)
        {
            DigitSprites = digitSprites;

            Digits = new List<int>();

            // Starts at the place value of the first sprite. For [3, 0, 5] that is 100, giving 300
            // + 0 + 5 = 305.
            int placeVal = (int) Math.Pow(BaseTen, digitSprites.Count - 1);
            foreach (DigitSprite digitSprite in digitSprites)
            {
                Digits.Add(digitSprite.PlaceDigit);
                Number += digitSprite.PlaceDigit * placeVal;

                placeVal /= BaseTen;
            }

            InitFinal();
        }

        private NumberSprite(DigitSprite sprite)
        {
            DigitSprites = new List<DigitSprite>();
            DigitSprites.Add(sprite);

            Digits = new List<int>();
            Digits.Add(sprite.PlaceDigit);

            Number = sprite.PlaceDigit;

            InitFinal();
        }

        private void InitFinal()
        {
            // Every digit is taken to share the first sprite's size and scale. An empty list
            // throws here.
            SetDigitDimensions(DigitSprites[0]);
            AddDigitSpritesAsChildren();
        }

        private List<DigitSprite> DigitSprites { get; set; }
        private List<int> Digits { get; set; }
        private CCTexture2D EffectTexture { get; set; }

        public int Number { get; set; }

        private float digitHeight;
        private float digitWidth;
        private float digitScale;

        /// <summary>
        /// Setting this rescales every digit sprite to the same value and lays them out again
        /// around the centre.
        /// </summary>
        public float DigitScale
        {
            get
            {
                return digitScale;
            }
            set
            {
                digitScale = value;

                foreach(DigitSprite digitSprite in DigitSprites)
                {
                    digitSprite.Scale = digitScale;
                }

                Calibrate();
            }
        }

        private float DigitWidth
        {
            get
            {
                // With no digits the width is zero, so Width is zero too.
                if (Digits.Count > 0)
                {
                    return digitWidth;
                }

                return 0f;
            }
        }

        private float DigitHeight
        {
            get
            {
                return digitHeight;
            }
        }

        private float DigitScaledWidth
        {
            get
            {
                return DigitWidth * DigitScale;
            }
        }

        private float DigitScaledHeight
        {
            get
            {
                return DigitHeight * DigitScale;
            }
        }

        public float Width
        {
            get
            {
                // Total row width, treating all digits as equal in width with no spacing between
                // them.
                return DigitScaledWidth * Digits.Count;
            }
        }

        public float Height
        {
            get
            {
                return DigitScaledHeight;
            }
        }

        private float centerX;
        private float centerY;

        /// <summary>
        /// Setting either centre coordinate repositions every digit sprite at once.
        /// </summary>
        public float CenterX
        {
            get
            {
                return centerX;
            }
            set
            {
                centerX = value;
                Calibrate();
            }
        }

        public float CenterY
        {
            get
            {
                return centerY;
            }
            set
            {
                centerY = value;
                Calibrate();
            }
        }

        private void SetDigitDimensions(DigitSprite digitSprite)
        {
            digitWidth = digitSprite.ContentSize.Width;
            digitHeight = digitSprite.ContentSize.Height;
            digitScale = digitSprite.Scale;
        }

        private void AddDigitSpritesAsChildren()
        {
            foreach(DigitSprite digitSprite in DigitSprites)
            {
                this.AddChild(digitSprite);
            }

            Calibrate();
        }

        public void Update(int num)
        {
            // Number takes the argument before EvaluateNewNumber checks it.
            Number = num;

            // will need to update new digit sprites
            int oldDigitsCount = Digits.Count;
            Digits = EvaluateNewNumber(num);

            // Digits already holds the new count before sprites are added or removed. Calibrate
            // relies on this when MoveToLeftBy or MoveToRightBy shifts the centre.
            if (Digits.Count > oldDigitsCount)
            {
                AddDigitSprites(Digits.Count - oldDigitsCount);
            }
            else if (Digits.Count < oldDigitsCount)
            {
                RemoveDigitSprites(oldDigitsCount - Digits.Count);
            }

            // Runs after the count adjustment, so every sprite index has a matching digit.
            UpdateDigitSprites();
        }

        /// <summary>
        /// Each sprite, including any just added, grows to 1.75 times DigitScale over 0.1 s and
        /// shrinks back over another 0.1 s.
        /// </summary>
        public void UpdateWithAnimation(int num)
        {
            Update(num);

            foreach (DigitSprite digitSprite in DigitSprites)
            {
                CCScaleTo scaleUp = new CCScaleTo(AnimationDurationUnit, DigitScale * 1.75f);
                CCScaleTo scaleDown = new CCScaleTo(AnimationDurationUnit, DigitScale);
                CCSequence seq = new CCSequence(scaleUp, scaleDown);
                digitSprite.RunAction(seq);
            }
        }

        private void UpdateDigitSprites()
        {
            for (int placeIndex = 0; placeIndex < DigitSprites.Count; placeIndex++)
            {
                int placeDigit = Digits[placeIndex];
                DigitSprite digitSprite = DigitSprites[placeIndex];

                digitSprite.Update(placeDigit);
            }
        }

        private void Calibrate()
        {
            if (Digits.Count == 1)
            {
                DigitSprite digit = DigitSprites[0];
                digit.PositionX = CenterX;
                digit.PositionY = CenterY;
                return;
            }

            // Steps right one scaled digit width per sprite from the first position. The count
            // used is Digits.Count, which can differ from the sprite count during Update.
            float firstDigitPosX = GetFirstDigitPosX();

            float posY = CenterY;

            float posX = firstDigitPosX;
            foreach (DigitSprite digitSprite in DigitSprites)
            {
                digitSprite.PositionX = posX;
                digitSprite.PositionY = posY;

                posX += DigitScaledWidth;
            }
        }

        private float GetFirstDigitPosX()
        {
            // Puts the middle of the row on CenterX. With width 10 and centre 100, four digits
            // start at 95 - 10 = 85 (85, 95, 105, 115), and three start at 100 - 10 = 90 (90, 100,
            // 110).
            bool digitCountIsEven = (Digits.Count % 2 == 0);

            float posX;
            if (digitCountIsEven)
            {
                posX = (CenterX - DigitScaledWidth / 2) - DigitScaledWidth * ((Digits.Count / 2) - 1);
            }
            else
            {
                posX = CenterX - DigitScaledWidth * ((Digits.Count - 1) / 2);
            }

            return posX;
        }

        private void AddDigitSprites(int numOfSlots)
        {
            // Shifts the centre left by half a digit per new slot, and the new sprites fill in on
            // the right. Two digits at 95 and 105 (centre 100) growing to three become 85, 95 and
            // a new sprite at 105.
            MoveToLeftBy(numOfSlots);

            var lastDigitSprite = DigitSprites[DigitSprites.Count - 1];
            float posX = lastDigitSprite.PositionX + DigitScaledWidth;
            float posY = lastDigitSprite.PositionY;

            for (int slot = 0; slot < numOfSlots; slot++)
            {
                DigitSprite sprite = DigitSprite.GetDigit(0); // using default 0

                sprite.PositionX = posX;
                sprite.PositionY = posY;
                sprite.Scale = DigitScale;

                DigitSprites.Add(sprite);
                // Added with this node's own ZOrder; UpdateDigitSprites sets the real digit
                // afterwards.
                this.AddChild(sprite, ZOrder);

                posX += DigitScaledWidth;
            }
        }

        private void RemoveDigitSprites(int numOfSlots)
        {
            // Moves the centre right by half a digit per removed slot, then trims from the end.
            // Three digits at 85, 95 and 105 (centre 95) shrinking to two become 95 and 105.
            MoveToRightBy(numOfSlots);

            int firstIndexOfSpriteToDisappear = DigitSprites.Count - numOfSlots;
            // Iterates backwards so that RemoveAt does not shift the indices still to be visited.
            for (int i = DigitSprites.Count - 1; i >= firstIndexOfSpriteToDisappear; i--)
            {
                var digitSprite = DigitSprites[i];
                digitSprite.RemoveFromParent();

                DigitSprites.RemoveAt(i);
            }
        }

        private void MoveToLeftBy(int numOfDigits)
        {
            foreach (DigitSprite digitSprite in DigitSprites)
            {
                digitSprite.PositionX -= (numOfDigits * DigitScaledWidth);
            }

            // Moves the centre by half a digit for each digit added. The setter relays out every
            // sprite.
            CenterX -= numOfDigits * DigitScaledWidth / 2;
        }

        private void MoveToRightBy(int numOfDigits)
        {
            foreach (DigitSprite digitSprite in DigitSprites)
            {
                digitSprite.PositionX += (numOfDigits * DigitScaledWidth);
            }

            CenterX += numOfDigits * DigitScaledWidth / 2;
        }
	}
}
