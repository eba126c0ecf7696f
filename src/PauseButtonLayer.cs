/*
 * Pause control for the play screen, placed in the bottom-right corner. Each press flips the pause
 * state and swaps the button's image between the pause and play sprites. It adds or removes an
 * option strip of replay and menu buttons to the left of the button, then reports the new state to
 * the selector given at construction. A scoreboard change published through the constructor's
 * publisher takes the pause button away.
 */
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;

namespace Alien
{
    public class PauseButtonLayer : MenuScreen
    {
        /// <summary>
        /// Receives the state after the toggle: true when the game has just been paused.
        /// </summary>
        public delegate void OnPauseStateChanged(bool paused);

        public const string FilenameOptionMenuButton        = "option_menu_button";
        public const string FilenameOptionMenuButtonLarge   = "option_menu_button_large";

        private const string FilenameOptionBackground = "option_bg";
        private const string FilenameOptionReplayButton = "option_replay_button";
        private const string FilenameOptionPlayButton = "option_play_button";
        private const string FilenameOptionPauseButton = "option_pause_button";

        /// <summary>
        /// The background draws below the option menu, and both draw below the pause button.
        /// </summary>
        private const int OptionBackgroundOrderZ = -2;

        private const int OptionMenuOrderZ       = -1;

        private const int OptionPauseOrderZ = 0;

        private CCMenuItemImage pauseButton;
        private CCMenu          pauseMenu;
        private CCMenu          optionMenu;
        private CCSprite        optionBg;
        private CCSprite        optionPauseSprite;
        private CCSprite        optionPlaySprite;

        #region Properties
        private bool Paused
        {
            get;
            set;
        }

        /// <summary>
        /// Tracks whether the option background and menu are currently children. This keeps the add
        /// and remove steps from running twice in a row.
        /// </summary>
        private bool AddedOptionMenu
        {
            get;
            set;
        }

        private bool ScoreboardShowing
        {
            get;
            set;
        }

        private OnPauseStateChanged Selector
        {
            get;
            set;
        }

        private GameData Data
        {
            get;
            set;
        }
        #endregion

        /// <summary>
        /// Selector may be null; NotifyPauseStateChanged checks it before calling.
        /// </summary>
        public PauseButtonLayer(IScoreboardChangePublisher publisher, OnPauseStateChanged selector)
        {
            this.Data = GameData.SharedData;

            publisher.SubcribeScoreboardChange(this.OnScoreboardChanged);

            this.Selector = selector;

            this.AddPauseButton();
        }

        private void AddPauseButton()
        {
            LoadPauseButtonSprites();

            CCSize windowSize = CCDirector.SharedDirector.WinSize;
            pauseButton = new CCMenuItemImage(GetImagePath(FilenameOptionPauseButton), null, OnPauseButtonPressed);

            pauseMenu = new CCMenu(pauseButton);
            // Places the button half its size in from the right and bottom edges. For example, an
            // 800-wide window and a 64x64 button give the point (768, 32).
            pauseMenu.PositionX = windowSize.Width - (pauseButton.ContentSize.Width / 2);
            pauseMenu.PositionY = (pauseButton.ContentSize.Height / 2);
            this.AddChild(pauseMenu, OptionPauseOrderZ);
        }

        private void LoadPauseButtonSprites()
        {
            optionPauseSprite = GetSpriteFromImage(GetImagePath(FilenameOptionPauseButton));

            optionPlaySprite = GetSpriteFromImage(GetImagePath(FilenameOptionPlayButton));
        }

        private void RemovePauseButton()
        {
            pauseButton.RemoveFromParent();
        }

        private void AddOptionMenu()
        {
            if (!this.AddedOptionMenu)
            {
                // The background and menu are built on the first pause only and kept in fields.
                // Later pauses re-add the same nodes with their first positions.
                if (this.optionMenu == null)
                {
                    optionBg = GetSpriteFromImage(GetImagePath(FilenameOptionBackground));
                    // Puts the background's right edge against the pause button's left edge. With
                    // the menu at X 768, a 64-wide button and a 200-wide background, the centre is
                    // 768 - 32 - 100 = 636.
                    optionBg.PositionX = this.pauseMenu.PositionX - (this.pauseButton.ContentSize.Width / 2) - (optionBg.ContentSize.Width / 2);
                    optionBg.PositionY = this.pauseMenu.PositionY;

                    CCMenuItemImage replayButton = new CCMenuItemImage(GetImagePath(FilenameOptionReplayButton), null, OnReplayButtonPressed);
                    // The replay button is shifted right by half its width and the menu button
                    // left by half its width. The two therefore meet at the menu's origin, which
                    // is the background's centre.
                    replayButton.PositionX = replayButton.ContentSize.Width / 2;

                    CCMenuItemImage menuButton = new CCMenuItemImage(GetImagePath(FilenameOptionMenuButton), null, OnMenuButtonPressed);
                    menuButton.PositionX = -(menuButton.ContentSize.Width / 2);

                    this.optionMenu = new CCMenu(replayButton, menuButton);
                    optionMenu.PositionX = optionBg.PositionX;
                    optionMenu.PositionY = optionBg.PositionY;
                }

                this.AddChild(optionBg, OptionBackgroundOrderZ);
                this.AddChild(optionMenu, OptionMenuOrderZ);
                this.AddedOptionMenu = true;
            }
        }

        private void RemoveOptionMenu()
        {
            if (this.AddedOptionMenu)
            {
                // The nodes are detached but kept in their fields, so AddOptionMenu can re-add
                // them without rebuilding.
                this.optionBg.RemoveFromParent();
                this.optionMenu.RemoveFromParent();
                this.AddedOptionMenu = false;
            }
        }

        private void OnPauseButtonPressed(object sender)
        {
            this.TogglePauseState();
        }

        private void TogglePauseState()
        {
            // The flag flips first, so OnPause/OnResume and the selector all see the new state.
            this.Paused = !this.Paused;

            if (this.Paused)
            {
                this.OnPause();
            }
            else
            {
                this.OnResume();
            }

            this.NotifyPauseStateChanged();
        }

        private void OnResume()
        {
            pauseButton.NormalImage = optionPauseSprite;
            this.RemoveOptionMenu();
        }

        private void OnPause()
        {
            pauseButton.NormalImage = optionPlaySprite;
            this.AddOptionMenu();
            // The ad load is requested after the option menu is shown.
            Program.LoadAd();
        }

        private void NotifyPauseStateChanged()
        {
            if (this.Selector != null)
            {
                this.Selector(this.Paused);
            }
        }

        private void OnMenuButtonPressed(object sender)
        {
            ShowMenu();
        }

        private void OnReplayButtonPressed(object sender)
        {
            LaunchPlayingStage();
        }

        private void ShowMenu()
        {
            // PushScene keeps the current play scene on the director's stack beneath the menu
            // scene.
            CCDirector.SharedDirector.PushScene(GameMenuController.GetScene(true, true, Data.PlayingLevel));
        }

        private void LaunchPlayingStage()
        {
            GameLoader loader = GameLoader.Instance;
            // Replay reloads the level and stage stored in the shared game data.
            loader.TryLoadWithAd(Data.PlayingLevel, Data.PlayingStage);
        }

        private void OnScoreboardChanged(bool showing)
        {
            this.ScoreboardShowing = showing;
            // The button is taken away whatever the value of showing; that value is only stored.
            this.RemovePauseButton();
        }
    }
}
