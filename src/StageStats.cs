/*
 * Per-stage record of crystals, time and the point thresholds used for scoring; the full
 * constructor starts with all of the time left.
 */
using Newtonsoft.Json;

namespace Alien
{
    public class StageStats
    {
       
        public int CrystalsTotal { get; set; }
      
        public int CrystalsCollected { get; set; }
       
        public int TimeLevelSeconds { get; set; }
        
        public int TimeLeftSeconds { get; set; }

        /// <summary>
        /// True while any time remains: TimeLeftSeconds 0 with SubSecond 3 still counts as time
        /// left.
        /// </summary>
        public bool HasTimeLeft { get { return TimeLeftSeconds > 0 || SubSecond > 0; } }
       
        public int SubSecond { get; set; }

        /// <summary>
        /// A stage counts as cleared exactly when the fragment has been collected.
        /// </summary>
        public bool Cleared { get { return FragmentCollected; } }
        
        public bool FragmentCollected { get; set; }

        public int PointsForSilver { get; set; }

        public int PointsForGold { get; set; }

        public int PointsPerSecond { get; set; }

        public int PointsPerCrystal { get; set; }

        /// <summary>
        /// Leaves every value at 0 or false, so HasTimeLeft and Cleared both start false.
        /// </summary>
        public StageStats()
        {

        }

        public StageStats(int timeLevelSeconds, int crystalTotal, int pointsforsilver, int pointsforgold, int pointspersecond, int pointspercrystal)
        {
            TimeLevelSeconds = timeLevelSeconds;
            // The countdown starts full: a 90-second stage begins with 90 seconds left and no
            // sub-second part.
            TimeLeftSeconds = timeLevelSeconds;
            SubSecond = 0;
            CrystalsTotal = crystalTotal;
            PointsForSilver = pointsforsilver;
            PointsForGold = pointsforgold;
            PointsPerSecond = pointspersecond;
            PointsPerCrystal = pointspercrystal;
        }

        public void Tick()
        {
        }



    }
}
