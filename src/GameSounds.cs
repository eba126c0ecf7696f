/*
 * Plays sound effects and background tracks through CCSimpleAudioEngine from one shared node that
 * is created on first use. File names are kept as constants and resolved under the Sounds folder.
 * Every effect goes through PlayVoiceFx, which checks GameData's VoiceFxOn flag; background music
 * follows GameData's CurrentBackgroundMusic, and ToggleBackgroundMusic starts or stops it by the
 * SoundFxOn flag. Per-level arrays group the effects that PreloadSounds loads for a level, beside
 * a fixed set that PreloadUniversalSounds loads at startup. Because the class is a CCNode, the
 * shared instance can use the scheduler, which drives the music fade-out.
 */
using System.IO;

using Cocos2D;
using CocosDenshion;

namespace Alien
{
    public class GameSounds : CCNode
    {

        /// <summary>
        /// Effect set for level 1. The arrays reuse the file-name constants, so a file listed in
        /// two sets, such as the stone thuds in the desert and lava sets, resolves to the same path
        /// in each.
        /// </summary>
        private readonly string[] ForestSounds = 
            { SoundWoodImpact1,
              SoundWoodImpact2,
              SoundWoodImpact3,
              SoundRockHit1,
              SoundRockHit2,
              SoundGrass1,
              SoundGrass2 };

        /// <summary>
        /// Effect set for level 2, covering the three ice-break sizes plus the snow and ice impact
        /// variants.
        /// </summary>
        private readonly string[] IceSounds = 
            { Ice_Break_Small,
              Ice_Break_Medium,
              Ice_Break_Big,
              snow_impact1,
              snow_impact2,
              snow_impact3,
              ice_impact1,
              ice_impact2,
              ice_impact3,
              ice_impact4,
              ice_impact5};

        /// <summary>
        /// Effect set for level 4 in PreloadSounds.
        /// </summary>
        private readonly string[] DesertSounds =
            { SoundStoneImpact1,
              SoundStoneImpact2,
              SoundStoneImpact3,
              SoundSandImpact1,
              SoundSandImpact2,
              SoundTwister };

        /// <summary>
        /// Effect set for level 3 in PreloadSounds.
        /// </summary>
        private readonly string[] LavaSounds =
            { SoundStoneImpact1,
              SoundStoneImpact2,
              SoundStoneImpact3,
              SoundSteamBurst,
              SoundSteamBurstShort,
              SoundRockHit1,
              SoundRockHit2 };

        /// <summary>
        /// Effect set for level 5, including the three sensor-mover sounds whose running loop is
        /// stopped by id.
        /// </summary>
        private readonly string[] MachineSounds =
            { SoundMetalImpact1,
              SoundMetalImpact2,
              SoundMetalImpact3,
              SoundSensorMoverStart,
              SoundSensorMoverRunning,
              SoundSensorMoverEnd
            };

        /// <summary>
        /// Names matched by GetImpactSound. The comparison is exact and case-sensitive, so "grass"
        /// maps to ImpactSound.None.
        /// </summary>
        private const string ImpactSoundTypeGrass = "Grass";
        private const string ImpactSoundTypeWood = "Wood";
        private const string ImpactSoundTypeIceBreakBig = "IceBreakBig";
        private const string ImpactSoundTypeIceBreakMed = "IceBreakMed";
        private const string ImpactSoundTypeIceBreakSmall = "IceBreakSmall";
        private const string ImpactSoundTypeSnow = "Snow";
        private const string ImpactSoundTypeIce = "Ice";
        private const string ImpactSoundTypeSand = "Sand";
        private const string ImpactSoundTypeStone = "Stone";
        private const string ImpactSoundTypeMetal = "Metal";

        /// <summary>
        /// Public copies of two of the private type names, so code outside this class can produce
        /// strings that GetImpactSound recognises.
        /// </summary>
        public const string ImpactSoundGrass = ImpactSoundTypeGrass;
        public const string ImpactSoundWood = ImpactSoundTypeWood;


        /// <summary>
        /// Folder prefix that Path.Combine joins to every file name before the name reaches the
        /// engine.
        /// </summary>
        private const string SoundsFolder = "Sounds";
        private const string SoundWind = "wind.mp3";
        private const string SoundBirds = "birds.mp3";
        private const string SoundDesert = "desert.mp3";
        private const string SoundVolcano = "volcanobg.mp3";
        private const string SoundMachine = "machinebg.mp3";

        private const string IntroMusic = "music_intro.mp3";
        private const string TitleMenuMusic = "music_title_menu.mp3";
       
        // Voice effects
        private const string SoundCrystal = "collect_crystal.wav";
        private const string SoundHitter = "hittersound.wav";
        private const string SoundCollisionSciFi1 = "tonal_collisions_playful_scifi_1.wav";
        private const string SoundCollisionSciFi2 = "tonal_collisions_playful_scifi_2.wav";
        private const string SoundCollisionSciFi3 = "tonal_collisions_playful_scifi_3.wav";
        private const string SoundAlienHit1 = "alien_hit1.wav";
        private const string SoundAlienHit2 = "alien_hit2.wav";
        private const string SoundAlienHit3 = "alien_hit3.wav";
        private const string SoundAlienHit4 = "alien_hit4.wav";
        private const string SoundAlienFly = "alien_fly.wav";
        private const string SoundJump1= "alien_jump1.wav";
        private const string SoundJump2 = "alien_jump2.wav";
        private const string SoundJump3 = "alien_jump3.wav";
        private const string SoundAlienGetFragment = "alien_get_fragment.wav";

        private const string SoundAlienCry1 = "alien_cry.wav";
        private const string SoundAlienCry2 = "alien_cry2.wav";
        private const string SoundAlienCry3 = "alien_cry3.wav";
        
        // Sound effects
        private const string Ice_Break_Small = "ice_break_small.wav";
        private const string Ice_Break_Medium = "ice_break_medium.wav";
        private const string Ice_Break_Big = "ice_break_big.wav";
        private const string snow_impact1 = "snow_impact1.wav";
        private const string snow_impact2 = "snow_impact2.wav";
        private const string snow_impact3 = "snow_impact3.wav";
        private const string ice_impact1 = "ice_impact1.wav";
        private const string ice_impact2 = "ice_impact2.wav";
        private const string ice_impact3 = "ice_impact3.wav";
        private const string ice_impact4 = "ice_impact4.wav";
        private const string ice_impact5 = "ice_impact5.wav";
        private const string SoundWoodImpact1 = "wood_impact1.wav";
        private const string SoundWoodImpact2 = "wood_impact2.wav";
        private const string SoundWoodImpact3 = "wood_impact3.wav";
        private const string SoundGrass1= "grass1.wav";
        private const string SoundGrass2 = "grass2.wav";
        private const string SoundRockHit1 = "rock_hit1.wav";
        private const string SoundRockHit2 = "rock_hit2.wav";
        private const string SoundStoneImpact1 = "stone_thud01.wav";
        private const string SoundStoneImpact2 = "stone_thud02.wav";
        private const string SoundStoneImpact3 = "stone_thud03.wav";
        private const string SoundSandImpact1 = "sandImpact01.wav";
        private const string SoundSandImpact2 = "sandImpact02.wav";
        private const string SoundTwister = "twister.wav";
        private const string SoundSteamBurst = "steam-burst.wav";
        private const string SoundSteamBurstShort = "steam-burst-short.wav";
        private const string SoundFlameBurst = "flameburst.wav";
        private const string SoundMetalImpact1 = "metal_impact1.wav";
        private const string SoundMetalImpact2 = "metal_impact2.wav";
        private const string SoundMetalImpact3 = "metal_impact3.wav";
        private const string SoundSensorMoverStart="sensormoverstart.wav";
        private const string SoundSensorMoverRunning = "sensormoverrun.wav";
        private const string SoundSensorMoverEnd = "sensormoverend.wav";


        /// <summary>
        /// Music volume taken from the engine when this instance is built.
        /// RunBackgroundMusicCommand writes it back on every command, which undoes a fade started
        /// by FadeOutBGMusic.
        /// </summary>
        private float BGMusicVolumn;

      

        private static GameSounds sharedGameSounds = null;
        /// <summary>
        /// Gates PlayHitterSound; SetHitterSoundToFalse clears it.
        /// </summary>
        private bool PlayingHitterSound = false;

        private CCTimer TimeSinceLastAlienSound = new CCTimer();

        /// <summary>
        /// Captures the engine's current music volume as the level that later music commands
        /// restore.
        /// </summary>
        public GameSounds()
        {
            BGMusicVolumn = CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume;
        }

   

      

        

        /// <summary>
        /// Tracks whether this class started a track that has not yet been stopped through
        /// StopBackgroundMusic. ToggleBackgroundMusic uses it to avoid restarting a track that is
        /// already playing.
        /// </summary>
        private bool PlayingBackgroundMusic { get; set; }

        /// <summary>
        /// Created on first read, so that first creation fixes BGMusicVolumn for the shared
        /// instance.
        /// </summary>
        public static GameSounds SharedGameSounds
        {
            get
            {
                if (sharedGameSounds == null)
                {
                    sharedGameSounds = new GameSounds();
                }
                return sharedGameSounds;
            }
        }

        /// <summary>
        /// Schedules FadeOutVolumn on the shared node every 0.1 seconds. Each tick lowers the
        /// volume by 0.01, so from full volume 1.0 it takes about 100 ticks, roughly 10 seconds, to
        /// reach 0.
        /// </summary>
        public static void FadeOutBGMusic()
        {
            CCLog.Log("Starting Fade Out");
            SharedGameSounds.Schedule(FadeOutVolumn, 0.1f);
        }

        /// <summary>
        /// Scheduler callback: the delta argument is ignored and the step per tick is fixed. It
        /// unschedules itself once the engine reads back a music volume of 0.0.
        /// </summary>
        public static void FadeOutVolumn(float delta)
        {
           
           
            CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume -= 0.01f;
            CCLog.Log("CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume :" + CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume);
            if (CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume == 0.0f)
            {
                SharedGameSounds.Unschedule(FadeOutVolumn);
            }
        }

        /// <summary>
        /// Loads the effects every level uses, then sets the effects volume to 1.0.
        /// GameData.SetupGameData calls it once at startup, on the calling thread.
        /// </summary>
        public void PreloadUniversalSounds()
        {

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienHit1));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienHit2));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienHit3));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienHit4));

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienGetFragment));

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienFly));

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundJump1));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundJump2));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundJump3));

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienCry1));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienCry2));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundAlienCry3));
            
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundCollisionSciFi1));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundCollisionSciFi2));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundCollisionSciFi3));

            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundCrystal));
            CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(SoundHitter));

            CCSimpleAudioEngine.SharedEngine.EffectsVolume = 1.0f;
        }

        /// <summary>
        /// Maps a level number to its effect set: 1 forest, 2 ice, 3 lava, 4 desert, 5 machine. Any
        /// other number preloads nothing.
        /// </summary>
        public void PreloadSounds(int LevelSelect)
        {
            switch (LevelSelect)
            {
                case 1:
                    PreloadSounds(ForestSounds); break;
                case 2:
                    PreloadSounds(IceSounds); break;
                case 3:
                    PreloadSounds(LavaSounds); break;
                case 4:
                    PreloadSounds(DesertSounds); break;
                case 5:
                    PreloadSounds(MachineSounds); break;
            }
        }

        /// <summary>
        /// Each name is resolved under the Sounds folder before preloading, in the same path form
        /// that PlayVoiceFx later plays.
        /// </summary>
        private void PreloadSounds(string[] Sounds)
        {
            for(int Index = 0; Index < Sounds.Length; Index++)
            {
                CCSimpleAudioEngine.SharedEngine.PreloadEffect(GetLoadSoundFilePath(Sounds[Index]));
            }
        }

        /// <summary>
        /// Only level 1 has a set listed to unload here. Every call, whatever the level, ends by
        /// setting the effects volume to 1.0.
        /// </summary>
        public void UnloadSounds(int level)
        {
            switch(level)
            {
                case 1:
                    UnloadSounds(ForestSounds); break;
            }
            CCSimpleAudioEngine.SharedEngine.EffectsVolume = 1.0f;
        }

        private void UnloadSounds(string[] Sounds)
        {
            for (int Index = 0; Index < Sounds.Length; Index++)
            {
                CCSimpleAudioEngine.SharedEngine.UnloadEffect(GetLoadSoundFilePath(Sounds[Index]));
            }
        }

        private string FormatSoundFilePathWithExtension(string sound)
        {
           return Path.Combine(SoundsFolder, sound) + sound;
        }

        /// <summary>
        /// Joins the folder and the file name with the platform's separator; "wind.mp3" becomes
        /// Sounds/wind.mp3.
        /// </summary>
        private string GetBackgroundSoundFilePath(string fileWithExtension)
        {
            return Path.Combine(SoundsFolder, fileWithExtension);
        }

        /// <summary>
        /// Gives the same result as GetBackgroundSoundFilePath; it is used for effects in both
        /// preloading and playback.
        /// </summary>
        private string GetLoadSoundFilePath(string fileWithExtension)
        {
            return Path.Combine(SoundsFolder, fileWithExtension);
        }

        public void PlayCrystalCollection()
        {
            PlayVoiceFx(SoundCrystal);
        }

        /// <summary>
        /// Values 1 to 3 choose one of the three sci-fi collision sounds; any other value returns
        /// without playing anything.
        /// </summary>
        public void PlayTrophyAppearSound(int x)
        {
            string trophysound = null;
            switch (x)
            {
                case 1:
                    trophysound = SoundCollisionSciFi1; break;
                case 2:
                    trophysound = SoundCollisionSciFi2; break;
                case 3:
                    trophysound = SoundCollisionSciFi3; break;
                default:
                    return;
            }
            PlayVoiceFx(trophysound);
        }

        /// <summary>
        /// Skips playback while PlayingHitterSound is true.
        /// </summary>
        public void PlayHitterSound()
        {
            if (!PlayingHitterSound)
            {
                PlayVoiceFx(SoundHitter);
            }
        }

        public void PlaySoundAlienGetFragment()
        {
            PlayVoiceFx(SoundAlienGetFragment);
        }

        public void PlaySoundAlienMidAir()
        {
            PlayVoiceFx(SoundAlienFly);
        }

        /// <summary>
        /// Has the float-delta signature of a scheduler callback, so it can be scheduled to let
        /// PlayHitterSound play again after a delay.
        /// </summary>
        public void SetHitterSoundToFalse(float delta)
        {
            PlayingHitterSound = false;
        }

        /// <summary>
        /// Draws a random value and plays the cry variant for its case; a value with no case plays
        /// nothing. The random impact, jump and hit methods below follow the same pattern with
        /// their own variant counts.
        /// </summary>
        public void PlayAlienCry()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundAlienCry1);
                    break;
                case 1:
                    PlayVoiceFx(SoundAlienCry2);
                    break;
                case 2:
                    PlayVoiceFx(SoundAlienCry3);
                    break;
            }
        }

        public void PlaySteamSound()
        {
            PlayVoiceFx(SoundSteamBurst);
        }

        public void PlayFlameBurst()
        {
            PlayVoiceFx(SoundFlameBurst);
        }

        public void PlaySteamShortSound()
        {
            PlayVoiceFx(SoundSteamBurstShort);
        }

        /// <summary>
        /// Two variants; these files also appear in the forest and lava preload sets.
        /// </summary>
        public void PlayRockHitSound()
        {
            int x = CCRandom.Next(0, 2);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundRockHit1);
                    break;
                case 1:
                    PlayVoiceFx(SoundRockHit2);
                    break;
            }
        }

        public void PlayStoneImpactSound()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundStoneImpact1);
                    break;
                case 1:
                    PlayVoiceFx(SoundStoneImpact2);
                    break;
                case 2:
                    PlayVoiceFx(SoundStoneImpact3);
                    break;
            }
        }

        public void PlayMetalImpactSound()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundMetalImpact1);
                    break;
                case 1:
                    PlayVoiceFx(SoundMetalImpact2);
                    break;
                case 2:
                    PlayVoiceFx(SoundMetalImpact3);
                    break;
            }
        }

        public void PlaySensorMoverStart()
        {
            PlayVoiceFx(SoundSensorMoverStart);
        }

        /// <summary>
        /// Returns the engine's effect id so the caller can stop this sound later with
        /// StopSoundEffect. When voice effects are off, nothing plays and 0 is returned.
        /// </summary>
        public int PlaySensorMoverRun()
        {
            return PlayVoiceFx(SoundSensorMoverRunning);
        }

        public void PlaySensorMoverEnd()
        {
            PlayVoiceFx(SoundSensorMoverEnd);
        }

        public void PlaySandImpactSound()
        {
            int x = CCRandom.Next(0, 2);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundSandImpact1);
                    break;
                case 1:
                    PlayVoiceFx(SoundSandImpact2);
                    break;
            }
        }

        public void PlayTwister()
        {
            PlayVoiceFx(SoundTwister);
        }

        public void PlayWoodImpactSound()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundWoodImpact1);
                    break;
                case 1:
                    PlayVoiceFx(SoundWoodImpact2);
                    break;
                case 2:
                    PlayVoiceFx(SoundWoodImpact3);
                    break;
            }
        }

        public void PlayIceBreakSmall()
        {
            PlayVoiceFx(Ice_Break_Small);
        }

        public void PlayIceBreakMedium()
        {
            PlayVoiceFx(Ice_Break_Medium);
        }

        public void PlayIceBreakBig()
        {
            PlayVoiceFx(Ice_Break_Big);
        }

        public void PlaySnowImpactSound()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(snow_impact1);
                    break;
                case 1:
                    PlayVoiceFx(snow_impact2);
                    break;
                case 2:
                    PlayVoiceFx(snow_impact3);
                    break;
            }
        }

        public void PlayIceImpactSound()
        {
            // Five ice impact variants, mapped to cases 0 to 4.
            int x = CCRandom.Next(0, 5);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(ice_impact1);
                    break;
                case 1:
                    PlayVoiceFx(ice_impact2);
                    break;
                case 2:
                    PlayVoiceFx(ice_impact3);
                    break;
                case 3:
                    PlayVoiceFx(ice_impact4);
                    break;
                case 4:
                    PlayVoiceFx(ice_impact5);
                    break;
            }
        }

        public void PlayAlienHitSound()
        {
            int x = CCRandom.Next(0, 4);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundAlienHit1);
                    break;
                case 1:
                    PlayVoiceFx(SoundAlienHit2);
                    break;
                case 2:
                    PlayVoiceFx(SoundAlienHit3);
                    break;
                case 3:
                    PlayVoiceFx(SoundAlienHit4);
                    break;
            }
        }
        public void PlayAlienJump()
        {
            int x = CCRandom.Next(0, 3);
            switch (x)
            {
                case 0:
                    PlayVoiceFx(SoundJump1);
                    break;
                case 1:
                    PlayVoiceFx(SoundJump2);
                    break;
                case 2:
                    PlayVoiceFx(SoundJump3);
                    break;
            }
        }

        public void StopAllSoundEffects()
        {
            CCSimpleAudioEngine.SharedEngine.StopAllEffects();
        }

        /// <summary>
        /// Takes an id returned through PlayVoiceFx, such as the one from PlaySensorMoverRun, and
        /// passes it to the engine.
        /// </summary>
        public void StopSoundEffect(int sound)
        {
            CCSimpleAudioEngine.SharedEngine.StopEffect(sound);
        }

        public void PlayGrassImpactSound()
        {
            int x = CCRandom.Next(0, 2);
            switch(x)
            {
                case 0:
                    PlayVoiceFx(SoundGrass1);
                    break;
                case 1:
                    PlayVoiceFx(SoundGrass2);
                    break;
            }
        }

        /// <summary>
        /// Every effect in this class passes through here. When GameData's VoiceFxOn is false,
        /// nothing plays and 0 is returned instead of an engine id. The path is built the same way
        /// as for preloading.
        /// </summary>
        private int PlayVoiceFx(string fileWithExtension)
        {
            if(GameData.SharedData.VoiceFxOn)
            {
                return CCSimpleAudioEngine.SharedEngine.PlayEffect(GetLoadSoundFilePath(fileWithExtension));
            }
		
			return 0;
        }
        /// <summary>
        /// Restores the saved music volume first, so a track chosen after a fade can be heard
        /// again. Each change command stores its choice in GameData and plays it through
        /// PlayBackgroundMusic, which reads the choice back. Silence only stops playback and leaves
        /// CurrentBackgroundMusic as it was, so ToggleBackgroundMusic can restart that same track.
        /// </summary>
        public void RunBackgroundMusicCommand(BackGroundMusicCommand Command)
        {

            CCSimpleAudioEngine.SharedEngine.BackgroundMusicVolume = BGMusicVolumn;
            switch (Command)
            {
                case BackGroundMusicCommand.ChangeToBirdsBG:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.BirdsBG;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToWindBG:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.WindBG;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToDesertBG:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.DesertBG;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToVolcanoBG:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.VolcanoBG;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToMachineBG:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.MachineBG;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToIntro:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.Intro;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.ChangeToTitle:
                    GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.Title;
                    PlayBackgroundMusic();
                    break;
                case BackGroundMusicCommand.Silence:
                    StopBackgroundMusic();
                    break;
            }

        }

        /// <summary>
        /// Calls the engine only when this class believes a track is playing, and clears the flag
        /// in either case.
        /// </summary>
        public void StopBackgroundMusic()
        {
            if (PlayingBackgroundMusic)
            {
                CCSimpleAudioEngine.SharedEngine.StopBackgroundMusic();
            }
            PlayingBackgroundMusic = false;
        }

        /// <summary>
        /// Always stops the current track first. Every track loops except the intro, which plays
        /// once. An enum value with no case leaves musicFile empty, so nothing starts and
        /// PlayingBackgroundMusic stays false.
        /// </summary>
        public void PlayBackgroundMusic() // Play background for current level
        {
            StopBackgroundMusic();
            CCLog.Log("PLay Music: " + GameData.SharedData.CurrentBackgroundMusic.ToString());

            string musicFile = "";
            bool loop = true;
            switch (GameData.SharedData.CurrentBackgroundMusic)
            {
                case BackGroundMusic.BirdsBG:
                    musicFile = SoundBirds ; break;
                case BackGroundMusic.WindBG:
                    musicFile = SoundWind; break;
                case BackGroundMusic.DesertBG:
                    musicFile = SoundDesert; break;
                case BackGroundMusic.VolcanoBG:
                    musicFile = SoundVolcano; break;
                case BackGroundMusic.MachineBG:
                    musicFile = SoundMachine; break;
                case BackGroundMusic.Intro:
                    musicFile = IntroMusic;
                    loop = false;
                    break;
                case BackGroundMusic.Title:
                    musicFile = TitleMenuMusic;
                    break;

            }

            if (!string.IsNullOrEmpty(musicFile))
            {
                CCSimpleAudioEngine.SharedEngine.PlayBackgroundMusic(GetBackgroundSoundFilePath(musicFile), loop);
                PlayingBackgroundMusic = true;
            }

        }


        /// <summary>
        /// Music follows GameData's SoundFxOn flag, not VoiceFxOn, which gates effects. With
        /// SoundFxOn set and nothing playing, the track in CurrentBackgroundMusic starts from the
        /// beginning; with it cleared, music stops.
        /// </summary>
        public void ToggleBackgroundMusic()
        {
           

            if (GameData.SharedData.SoundFxOn)
            {
                if (!PlayingBackgroundMusic)
                {
                    PlayBackgroundMusic();
                   
                }
            }
            else
            {
                StopBackgroundMusic();
            }
        }


        /// <summary>
        /// Maps an impact type name to ImpactSound by whole-string, case-sensitive comparison. A
        /// null, unknown or differently cased name gives ImpactSound.None. Example: "IceBreakMed"
        /// gives IceBreakMed, and "Ice" matches only Ice, not any of the IceBreak names.
        /// </summary>
        public ImpactSound GetImpactSound(string soundName)
        {
            if(soundName == ImpactSoundTypeGrass)
            {
                return ImpactSound.Grass;
            }
            else if(soundName == ImpactSoundTypeWood)
            {
                return ImpactSound.Wood;
            }
            else if(soundName == ImpactSoundTypeIceBreakBig)
            {
                return ImpactSound.IceBreakBig;
            }
            else if(soundName == ImpactSoundTypeIceBreakMed)
            {
                return ImpactSound.IceBreakMed;
            }
            else if(soundName == ImpactSoundTypeIceBreakSmall)
            {
                return ImpactSound.IceBreakSmall;
            }
            else if(soundName == ImpactSoundTypeSnow)
            {
                return ImpactSound.Snow;
            }
            else if(soundName == ImpactSoundTypeIce)
            {
                return ImpactSound.Ice;
            }
            else if (soundName == ImpactSoundTypeSand)
            {
                return ImpactSound.Sand;
            }
            else if (soundName == ImpactSoundTypeStone)
            {
                return ImpactSound.Stone;
            }
            else if(soundName == ImpactSoundTypeMetal)
            {
                return ImpactSound.Metal;
            }
           
            return ImpactSound.None;
        }

    }
}
