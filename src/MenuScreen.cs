using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;
using Box2D.Common;

namespace Alien
{
    /// <summary>
    /// This is the base class for all screens containing menus, like the title screen.
    /// </summary>
    public class MenuScreen : CMCCLayer
    {
        private const string MenuFolder = "Menu";
        
        /// <summary>
        /// Static so that only one delayed music start is pending across all menu screens; it is
        /// cleared when that start runs.
        /// </summary>
        private static bool TitleMusicScheduled = false;

        /// <summary>
        /// Constructor of the MenuScreen.
        /// </summary>
        public MenuScreen()
        {
        }
        public override void OnEnterTransitionDidFinish()
        {
            base.OnEnterTransitionDidFinish();
            // Music switches from Intro to Title only once the transition has finished, and only
            // if no switch is already queued.
            if (GameData.SharedData.CurrentBackgroundMusic == BackGroundMusic.Intro && !TitleMusicScheduled)
            {
                TitleMusicScheduled = true;
                CCLog.Log("ScheduleOnce(AfterIntroStartMenuMusic, 1.0f)");
                this.ScheduleOnce(AfterIntroStartMenuMusic, 1.0f);
            }
        }
        /// <summary>
        /// A start still pending leaves with the layer, so the next menu screen can queue its own.
        /// </summary>
        public override void OnExit()
        {
            base.OnExit();
            if (TitleMusicScheduled)
            {
                Unschedule(AfterIntroStartMenuMusic);
                TitleMusicScheduled = false;
            }
        }
        /// <summary>
        /// Used by the menu pages to start the background music 1 second after
        /// the intro animation starts.
        /// </summary>
        public void AfterIntroStartMenuMusic(float delta)
        {
            CCLog.Log("AfterIntroStartMenuMusic");
            
            // The state is checked again because the music may have changed during the one second
            // delay.
            if(GameData.SharedData.CurrentBackgroundMusic == BackGroundMusic.Intro)
            {
                GameData.SharedData.CurrentBackgroundMusic = BackGroundMusic.Title;
                if (GameData.SharedData.SoundFxOn)
                {
                    GameSounds.SharedGameSounds.PlayBackgroundMusic();
                }
                else
                {
                    // Sound off still moves the state to Title, so the switch is not repeated
                    // later.
                    GameSounds.SharedGameSounds.StopBackgroundMusic();
                }
            }

            TitleMusicScheduled = false;
        }
        /// <summary>
        /// Gets the full path and filename to load. EX) Menu/imagename
        /// </summary>
        public static string GetImagePath(string image)
        {
            return System.IO.Path.Combine(MenuFolder, image);
        }

        /// <summary>
        /// Gets a CCSprite from its name and sets it default values
        /// </summary>
        public CCSprite GetSpriteFromImage(string SpriteName)
        {
            return CacheManager.GetSpriteWithDefaults(SpriteName);
        }
    }
}
