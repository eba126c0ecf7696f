/*
 * Stores each stage's score in the shared user defaults under a key built from its level and
 * stage, and sums all stages on request. A single lazily created instance wraps the defaults
 * store, and every setter flushes at once. A separate stored counter, together with a game-data
 * flag, decides ShouldPostToFB.
 */
namespace Alien {
    #region Using Directives

    using Cocos2D;
    using System;

    #endregion

    public class ScoreKeeper {
        /// <summary>
        /// Formats to keys such as "score2_3" for level 2, stage 3.
        /// </summary>
        private const string ScoreBaseKey = "score{0}_{1}";
        private const string FBCurrentScoreKey = "fb_current_score";
        private const int FBPostScoreThreshold = 10;
        private static ScoreKeeper instance;
        private readonly CCUserDefault defaults;

        #region Properties

        public static ScoreKeeper Instance
        {
            get
            {
                // The constructor is private, so this getter is the only way to get an instance.
                if (instance == null) instance = new ScoreKeeper();
                return instance;
            }
        }

        public int TotalScore {
            get {
                int totalScore = 0;
                // Levels and stages are 1-based, and a stage with no stored score adds 0.
                for (int l = 1; l <= LevelExtension.NumberOfLevels; l++) {
                    for (int s = 1; s <= l.NumberOfStages(); s++) {
                        totalScore += GetScoreFor(l, s);
                    }
                }

                Logger.Print(GetType(), "Total score: " + totalScore);
                return totalScore;
            }
        }

        private int FBCurrentScore
        {
            get { return defaults.GetIntegerForKey(FBCurrentScoreKey, 0); }
            set { 
                defaults.SetIntegerForKey(FBCurrentScoreKey, value); 
                defaults.Flush();
            }
        }

        public bool ShouldPostToFB {
            // True only when the counter is a multiple of 10: for example 20 passes, 25 fails, and
            // an unset counter reads as 0 and passes.
            get { return GameData.SharedData.FbEnabled && FBCurrentScore % FBPostScoreThreshold == 0; }
        }

        #endregion

        private ScoreKeeper() {
            defaults = CCUserDefault.SharedUserDefault;
        }

        #region Public Methods

        public int GetScoreFor(int level, int stage)
        {
            return defaults.GetIntegerForKey(string.Format(ScoreBaseKey, level, stage), 0);
        }

        public void SetScoreFor(int level, int stage, int score)
        {
            defaults.SetIntegerForKey(String.Format(ScoreBaseKey, level, stage), score);
            defaults.Flush();
        }

        #endregion
    }
}
