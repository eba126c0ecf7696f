namespace Alien
{
    /// <summary>
    /// The level numbers GameData.PlayingLevel holds, 1 to 5 as in Level.
    /// </summary>
    public static class LevelCollection
    {
        public const int Level1 = 1;
        public const int Level2 = 2;
        public const int Level3 = 3;
        public const int Level4 = 4;
        public const int Level5 = 5;
    }
}
