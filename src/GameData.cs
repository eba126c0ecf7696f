/*
 * Keeps the player's settings and level progress in one shared instance that is created on first
 * use. It loads every value from CCUserDefault when built and writes each change straight back
 * with a flush. Progress is a map from level number to the highest unlocked stage, where 0 marks a
 * locked level; StageIsLocked, TryIncrementStageData and OnFirstLevelCleared read and advance it.
 * PlayingLevel and PlayingStage hold the current selection, which the stage-advancing methods
 * read. SetupGameData is a one-time startup hook that preloads shared sounds and, on a background
 * thread, common graphics.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
    public class GameData 
    {
        private const string VoiceFxKey = "VoiceFxOnKey";
        private const string SoundFxKey = "SoundFxOnKey";
        private const string FirstRunKey = "FirstRunKey";
        private const string TutorialSwipeShownKey = "TutorialSwipeShownKey";
        private const string TutorialTapShownKey = "TutorialTapShownKey";
        private const string NumberGameLoadedKey = "NumberGameLoadedKey";
        private const string AdEnabledKey = "AdEnabledKey";
        private const string FbEnabledKey = "FbEnabledKey";

        /// <summary>
        /// Format pattern for the per-level progress key; level 3 gives "LatestStageOfLevel3Key".
        /// </summary>
        private const string FormattedLatestStageKey = "LatestStageOfLevel{0}Key";

        /// <summary>
        /// Stored latest-stage value meaning the whole level is locked; any value of 1 or more
        /// means stages up to that number are open.
        /// </summary>
        private const int InvalidStage = 0;


        public delegate void OnLevelsUnlocked();
        /// <summary>
        /// Raised by OnFirstLevelCleared, which then drops every subscriber, so a handler added
        /// before that call runs once.
        /// </summary>
        public static event OnLevelsUnlocked LevelsUnlockedHandlers;

        private static GameData sharedData = null;
        /// <summary>
        /// Built on first read; construction loads every stored setting and all level progress, so
        /// the first access reads from CCUserDefault.
        /// </summary>
        public static GameData SharedData
        {
            get
            {
                if (sharedData == null)
                {
                    sharedData = new GameData();
                }
                return sharedData;
            }
        }

        private bool firstRun = false;
        private bool soundFxOn = false;
        private bool voiceFxOn = false;
        private bool tutorialSwipeShown = false;
        private bool tutorialTapShown = false;
        private int numberGameLoaded = 0;
        private bool adEnabled = true;
        private bool fbEnabled = false;
        private bool HasInitBeenRun = false;

        private readonly CCUserDefault Defaults;
        
        /// <summary>
        /// Level number to highest unlocked stage, filled for levels 1 through
        /// LevelExtension.NumberOfLevels by InitLatestStages; the indexer throws
        /// KeyNotFoundException for any other number.
        /// </summary>
        private Dictionary<int, int> LatestStages { get; set; }

        /// <summary>
        /// This setter and the similar ones below update the cached field, store it under its key
        /// and flush at once, so the change is written to storage immediately.
        /// </summary>
        public int NumberGameLoaded
        {
            get { return numberGameLoaded; }
            set
            {
                numberGameLoaded = value;
                Defaults.SetIntegerForKey(NumberGameLoadedKey, numberGameLoaded);
                Defaults.Flush();
            }
        }

        public bool AdEnabled
        {
            get { return adEnabled; }
            set
            {
                adEnabled = value;
                Defaults.SetBoolForKey(AdEnabledKey, adEnabled);
                Defaults.Flush();
            }
        }

        public bool FbEnabled
        {
            get { return fbEnabled; }
            set
            {
                fbEnabled = value;
                Defaults.SetBoolForKey(FbEnabledKey, fbEnabled);
                Defaults.Flush();
            }
        }

        public bool LoadLevelAfterResume { get; set; }

        public int PlayingStage { get; set; }
        public int PlayingLevel { get; set; }

        public BackGroundMusic CurrentBackgroundMusic { get; set; }

        /// <summary>
        /// True when PlayingStage equals the stage count LevelExtension reports for PlayingLevel;
        /// for a level with 10 stages, stage 10 is last.
        /// </summary>
        public bool PlayingStageIsLast
        {
            get
            {
                int lastStage = LevelExtension.NumberOfStages(PlayingLevel);
                return PlayingStage == lastStage;
            }
        }

        public bool FirstRun
        {
            get { return firstRun; }
            set
            {
                Defaults.SetBoolForKey(FirstRunKey, value);
                Defaults.Flush();
            }
        }

        /// <summary>
        /// Derived from progress rather than stored: Level.Ice counts as open once its latest stage
        /// is no longer 0, which OnFirstLevelCleared brings about.
        /// </summary>
        public bool FirstLevelCleared
        {
            get
            {
                return !LevelIsLocked(Level.Ice);
            }
        }
        

        public bool TutorialTapShown
        {
            get { return tutorialTapShown; }
            set
            {
                tutorialTapShown = value;
                Defaults.SetBoolForKey(TutorialTapShownKey, tutorialTapShown);
                Defaults.Flush();
            }
        }

        public bool TutorialSwipeShown
        {
            get { return tutorialSwipeShown; }
            set
            {
                tutorialSwipeShown = value;
                Defaults.SetBoolForKey(TutorialSwipeShownKey, tutorialSwipeShown);
                Defaults.Flush();
            }
        }

        public bool SoundFxOn
        {
            get { return soundFxOn; }
            set
            {
                soundFxOn = value;
                Defaults.SetBoolForKey(SoundFxKey, soundFxOn);
                Defaults.Flush();
            }
        }

        public bool VoiceFxOn
        {
            get { return voiceFxOn; }
            set
            {
                voiceFxOn = value;
                Defaults.SetBoolForKey(VoiceFxKey, voiceFxOn);
                Defaults.Flush();
            }
        }

        /// <summary>
        /// Fresh-install defaults: sound and voice effects on, ads on, FbEnabled off, tutorials not
        /// shown, game-loaded count 0, and the first-run flag true.
        /// </summary>
        private GameData()
        {
            Defaults = CCUserDefault.SharedUserDefault;

            firstRun = Defaults.GetBoolForKey(FirstRunKey, true);
            soundFxOn = Defaults.GetBoolForKey(SoundFxKey, true);
            voiceFxOn = Defaults.GetBoolForKey(VoiceFxKey, true);
            tutorialSwipeShown = Defaults.GetBoolForKey(TutorialSwipeShownKey, false);
            tutorialTapShown = Defaults.GetBoolForKey(TutorialTapShownKey, false);
            adEnabled = Defaults.GetBoolForKey(AdEnabledKey, true);
            fbEnabled = Defaults.GetBoolForKey(FbEnabledKey, false);
            numberGameLoaded = Defaults.GetIntegerForKey(NumberGameLoadedKey, 0);

            InitLatestStages();
        }

        /// <summary>
        /// Levels from 2 upward default to 0, so they start locked. Outside release builds, levels
        /// 2 to 5 that are still 0 are opened up to stage 10. Example: on a fresh non-release
        /// install level 4 gets 10, while level 6, if it exists, stays 0.
        /// </summary>
        private void InitLatestStages()
        {
            LatestStages = new Dictionary<int, int>();
            
            InitFirstLevelLatestStage();

            for (int i = 2; i <= LevelExtension.NumberOfLevels; i++)
            {
                string key = GetLatestStageKey(i);
                int latest = Defaults.GetIntegerForKey(key, InvalidStage);
                if (!ModeHelper.IsRelease && (i < 6) && (latest == InvalidStage))
                    latest = 10;
                LatestStages.Add(i, latest);
            }
        }
        /// <summary>
        /// Level 1 defaults to stage 1, so it is open on a fresh install; the non-release override
        /// to 10 applies only when 0 has actually been stored for it.
        /// </summary>
        private void InitFirstLevelLatestStage()
        {
            string key = GetLatestStageKey(1);
            int latest = Defaults.GetIntegerForKey(key, 1);
            if (!ModeHelper.IsRelease && (latest == InvalidStage))
                latest = 10;
            LatestStages.Add(1, latest);
        }

        private string GetLatestStageKey(int level)
        {
            return string.Format(FormattedLatestStageKey, level);
        }

        /// <summary>
        /// Only the first call does anything. Sound preloading runs on the calling thread; the JSON
        /// parse and graphics preload run on a new thread that is started here and not joined, so
        /// this returns before they finish.
        /// </summary>
        public void SetupGameData()
        {
            //Android - Pre load JsonFile
            if ( ! HasInitBeenRun)
            {
                HasInitBeenRun = true;
                CCLog.Log("GameSounds.SharedGameSounds.PreloadUniversalSounds()");
                GameSounds.SharedGameSounds.PreloadUniversalSounds();

                System.Threading.Thread thread = new System.Threading.Thread(
                delegate(){
                    JSONFile json = new JSONFile();
                    json.ParseJSON("{}");//Parse into memory
                    PreloadCommonGraphics();
                  });
                thread.Start();
            }
        }

        /// <summary>
        /// Fills the image caches for three crystal variants, one fragment and character set 1.
        /// SetupGameData calls it on its background thread, and other code can also call it
        /// directly.
        /// </summary>
        public void PreloadCommonGraphics()
        {
            CCLog.Log("Pre-loading common graphics...");
            GameCollectable.AddImagesToCache("crystal1", BodyType.Crystal);
            GameCollectable.AddImagesToCache("crystal2", BodyType.Crystal);
            GameCollectable.AddImagesToCache("crystal3", BodyType.Crystal);
            GameCollectable.AddImagesToCache("fragment1", BodyType.Fragment);
            Character.AddImagesToCache(1);
        }

        /// <summary>
        /// Example: a latest stage of 3 leaves stages 1 to 3 open and stage 4 locked, and a latest
        /// stage of 0 locks every stage. The level must be a key in LatestStages.
        /// </summary>
        public bool StageIsLocked(int level, int stage)
        {
            int latestStage = LatestStages[level];
            return latestStage == InvalidStage || latestStage < stage;
        }
        private bool LevelIsLocked(Level level)
        {
            int latestStage = LatestStages[level.FromEnum()];
            return latestStage == InvalidStage;
        }

        /// <summary>
        /// Advances progress only when the stage just played is the newest unlocked one and is not
        /// the level's last. Example: level 1 with latest 3 and PlayingStage 3 moves latest to 4;
        /// replaying stage 2 changes nothing. Call this before TryIncrementPlayingStage, because
        /// that method moves PlayingStage past the stage this one compares.
        /// </summary>
        public void TryIncrementStageData()
        {
            if (!PlayingStageIsLast && PlayingStage == LatestStages[PlayingLevel])
                IncrementStageData(PlayingLevel);
            
        }

        /// <summary>
        /// Increments the in-memory value first, then persists the new value under the level's key
        /// and flushes.
        /// </summary>
        private void IncrementStageData(int currentLevel)
        {
            LatestStages[currentLevel]++;
            string key = GetLatestStageKey(currentLevel);
            Defaults.SetIntegerForKey(key, LatestStages[currentLevel]);
            Defaults.Flush();
        }

        /// <summary>
        /// Moves every level from 2 upward on by one stage, which opens stage 1 of any level still
        /// at 0.
        /// </summary>
        public void OnFirstLevelCleared()
        {
            for (int i = 2; i <= LevelExtension.NumberOfLevels; i++)
                IncrementStageData(i);

            if (LevelsUnlockedHandlers != null)
            {
                LevelsUnlockedHandlers();
                LevelsUnlockedHandlers = null;
            }
        }

        /// <summary>
        /// Moves to the next stage of PlayingLevel unless it is already on the last one; the result
        /// tells the caller whether a next stage existed.
        /// </summary>
        public bool TryIncrementPlayingStage()
        {
            if (!PlayingStageIsLast)
            {
                PlayingStage++; 
                return true;
            }
            return false;
        }
        
    }
}
