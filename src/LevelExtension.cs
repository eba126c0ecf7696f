/*
 * Converts between level numbers and the Level enum and reports how many levels and stages exist.
 * NumberOfLevels is the count of enum names minus one, NumberOfStages reads a fixed table of ten
 * stages for each of levels 1 to 5, and FromInt returns Level.None for undefined numbers.
 */
using System;
using System.Collections.Generic;

namespace Alien
{
    public static class LevelExtension
    {
        public static int NumberOfLevels
        {
            get { return Enum.GetNames(typeof (Level)).Length - 1; }
        }

        private static readonly Dictionary<int, int> LevelStages = new Dictionary<int, int>()
                                                                       {
                                                                           {1, 10},
                                                                           {2, 10},
                                                                           {3, 10},
                                                                           {4, 10},
                                                                           {5, 10}
                                                                       };

        public static int NumberOfStages(this int level)
        {
            // The bound uses the table count, so it relies on the keys running 1 to Count without
            // gaps; level 6 or 0 throws here, not as a missing key.
            if (level <= 0 || level > LevelStages.Count)
                throw new ArgumentOutOfRangeException("Invalid level: " + level);

            return LevelStages[level];
        }

        public static Level FromInt(int level)
        {
            Type enumType = typeof(Level);
            if (Enum.IsDefined(enumType, level))
            {
                return (Level)Enum.ToObject(enumType, level);
            }
            return Level.None;
        }

        public static int FromEnum(this Level level)
        {
            // Converts through the enum's own type code, so a member with value 3 gives 3. The
            // unboxing cast to int succeeds only when that underlying type is int.
            return (int)Convert.ChangeType(level, level.GetTypeCode());
        }
    }
}
