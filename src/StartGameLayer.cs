/*
 * Title screen layer. On entry it lays out a dimmed background, a title pinned to the top-right
 * corner, and a start button centered under the title. Behind the button, four glow sprites rotate
 * forever and pulse in scale with staggered starts. After laying out, it asks Program to load an
 * ad. Pressing the button either plays the first-run intro or fades into game loading, and
 * AddMedal can place a medal, sign and score and compute their combined bounds.
 */
using System;
using System.Collections.Generic;
using Cocos2D;
using System.IO;

namespace Alien
{
    using Microsoft.Xna.Framework;

    public class StartGameLayer : CacheManagedCCLayer, IBackgoundSound
    {
        #region Constants
        
        /// <summary>
        /// Every texture of this screen lives under this folder, and QualifyFilename prefixes it.
        /// </summary>
        private const string Folder = "StartGame";

        private const string FilenameBackground = "start_game_bg";
        private const string FilenameButtonDefault = "start_game_button_default";
        private const string FilenameButtonPressed = "start_game_button_pressed";
        private const string FilenameButtonGlowMain = "start_game_glow_main";
        private const string FilenameButtonGlowHeartbeat1 = "start_game_glow_heartbeat1";
        private const string FilenameButtonGlowHeartbeat2 = "start_game_glow_heartbeat2";
        private const string FilenameButtonGlowHeartbeat3 = "start_game_glow_heartbeat3";
        private const string FilenameFacebookLogo = "start_game_facebook";
        private const string FilenameTitle = "start_game_title";

        private const string MedalBaseName = "start_game_medal";
        /// <summary>
        /// The medal animation runs at sixteen frames per second over MedalMaxFrame frames.
        /// </summary>
        private const float MedalAnimInterval = 1.0f / 16.0f;
        private const int MedalMaxFrame = 9;

        // Z order parameter
        private const int OrderZBackground = -3;
        /// <summary>
        /// The glow sits between the background and the button so the button draws over its halo;
        /// the Facebook icon at 0 draws above the medal it overlaps.
        /// </summary>
        private const int OrderZGlow = -2;
        private const int OrderZTitle = -1;
        private const int OrderZButton = -1;
        private const int OrderZTrophy = -1;
        private const int OrderZTrophyFacebook = 0;

        /// <summary>
        /// On a scale of 255, so the background is slightly translucent.
        /// </summary>
        private const int OpacityBackground = 235;

        // Positional parameter
        private const float WinPercentageCenterYButton = 1f/4f;

        // Size parameter
        private const float PaddingTitle = 5;

        /// <summary>
        /// Length of the white fade into the loading scene.
        /// </summary>
        private const float DurationSceneFadeOut = 1f;

        /// <summary>
        /// Each scale pulse and each rotation step lasts this long; scale alternates between 1.05
        /// and 1/1.05, and rotation adds 2 degrees per step.
        /// </summary>
        private const float DurationGlowEffect = 1.1f;
        private const float ScaleGlowEffect = 1.05f;
        private const float AngleGlowEffect = 2f;
        #endregion

        #region Members
        /// <summary>
        /// Set to true only on the first-run intro path of OnButtonPressed; nothing in this class
        /// resets it.
        /// </summary>
        public static bool LoadFirstStage = false;
        #region Private Members

        /// <summary>
        /// Bounds of the medal, multiplication sign and score, in that order; AssembleMedalRegion
        /// merges them into MedalRegion.
        /// </summary>
        private List<CCRect> MedalRegionRects { get; set; }
        private CCRect MedalRegion { get; set; }
        #endregion


        private float WinWidth { get; set; }
        private float WinHeight { get; set; }
        private CCSprite TitleSprite { get; set; }
        private CCMenu ButtonMenu { get; set; }

        private GameData Data { get; set; }
        private GameSounds Sound { get; set; }
        private CCDirector Director { get; set; }
        #endregion

        #region Constructors
        public StartGameLayer()
        {
            // The shared singletons are cached once for use by the button handler.
            Data = GameData.SharedData;
            Sound = GameSounds.SharedGameSounds;
            Director = CCDirector.SharedDirector;

            MedalRegionRects = new List<CCRect>();

            // Taps on the start button are handled by the CCMenu; TouchesEnded only defers to the
            // base.
            TouchEnabled = true;
            LoadAssetsIntoCache();
        }
        #endregion

        #region Overridden Methods
        private static string QualifyFilename(string filename)
        {
            return Path.Combine(Folder, filename);
        }
        public override void TouchesEnded(List<CCTouch> touches)
        {
            base.TouchesEnded(touches);
        }
        /// <summary>
        /// Appends this screen's textures to the caller's list and returns that same list.
        /// </summary>
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            spriteNames.Add(QualifyFilename(FilenameBackground));
            spriteNames.Add(QualifyFilename(FilenameButtonDefault));
            spriteNames.Add(QualifyFilename(FilenameButtonPressed));
            spriteNames.Add(QualifyFilename(FilenameButtonGlowMain));
            spriteNames.Add(QualifyFilename(FilenameButtonGlowHeartbeat1));
            spriteNames.Add(QualifyFilename(FilenameButtonGlowHeartbeat2));
            spriteNames.Add(QualifyFilename(FilenameButtonGlowHeartbeat3));
            spriteNames.Add(QualifyFilename(FilenameTitle));
            
            return spriteNames;
        }
        /// <summary>
        /// No sprite-frame sheets are requested, so the dictionary is returned unchanged.
        /// </summary>
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            return spriteFrameNames;
        }
        /// <summary>
        /// Medium priority, and GetCanChangeRAMPriority keeps it fixed.
        /// </summary>
        public override RAMPriority GetLayerRAMPriority()
        {
            return RAMPriority.Medium;
        }
        public override bool GetCanChangeRAMPriority()
        {
            return false;
        }
        public override void OnEnter()
        {
            base.OnEnter();

            // The window size is read on every entry, and every placement in AddContent is based
            // on it.
            WinWidth = CCDirector.SharedDirector.WinSize.Width;
            WinHeight = CCDirector.SharedDirector.WinSize.Height;
            AddContent();
            
            CCLog.Log("Load The Ad");
            // An ad load is requested each time this layer is entered.
            Program.LoadAd();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Order matters: AddButton reads TitleSprite's X, and AddButtonGlow reads ButtonMenu's
        /// position.
        /// </summary>
        private void AddContent()
        {
            AddBackground();
            AddTitle();
            AddButton();
            AddButtonGlow();
        }
        private void AddBackground()
        {
            var bg = new CCSprite(QualifyFilename(FilenameBackground));
            bg.PositionX = WinWidth/2;
            bg.PositionY = WinHeight/2;
            bg.Opacity = OpacityBackground;
            AddChild(bg, OrderZBackground);
        }
        private void AddTitle()
        {
            TitleSprite = new CCSprite(QualifyFilename(FilenameTitle));
            // With a centered anchor the title's right and top edges meet the window's; a 400x100
            // title in a 1024x768 window sits at (824, 718).
            TitleSprite.PositionX = WinWidth - (TitleSprite.ContentSize.Width/2);
            TitleSprite.PositionY = WinHeight - TitleSprite.ContentSize.Height/2;
            AddChild(TitleSprite, OrderZTitle);
        }
        private void AddButton()
        {
            // Normal and pressed images with no disabled image; a tap calls OnButtonPressed.
            var StartButton = new CCMenuItemImage(QualifyFilename(FilenameButtonDefault), QualifyFilename(FilenameButtonPressed), null, OnButtonPressed);
            ButtonMenu = new CCMenu(StartButton);

            // Centered under the title and a quarter of the way up the window, which is Y 192 in a
            // 768-high window.
            ButtonMenu.PositionX = TitleSprite.PositionX;
            ButtonMenu.PositionY = WinHeight * WinPercentageCenterYButton;

            AddChild(ButtonMenu, OrderZButton);
        }
        private void AddButtonGlow()
        {
            var GlowMain = new CCSprite(QualifyFilename(FilenameButtonGlowMain));
            var Glow1 = new CCSprite(QualifyFilename(FilenameButtonGlowHeartbeat1));
            var Glow2 = new CCSprite(QualifyFilename(FilenameButtonGlowHeartbeat2));
            var Glow3 = new CCSprite(QualifyFilename(FilenameButtonGlowHeartbeat3));

            // All four glows share the button's center so they stack into one halo.
            var GlowPosition = ButtonMenu.Position;

            GlowMain.Position = GlowPosition;
            Glow1.Position = GlowPosition;
            Glow2.Position = GlowPosition;
            Glow3.Position = GlowPosition;

            AddChild(GlowMain, OrderZGlow);
            AddChild(Glow1, OrderZGlow);
            AddChild(Glow2, OrderZGlow);
            AddChild(Glow3, OrderZGlow);

            // The scale pulses start at 0, 0.1, 0.3 and 0.7 seconds, so the layers swell out of
            // step; rotation starts at once for all of them.
            ScheduleGlowScale(GlowMain, 0.0f);
            ScheduleGlowScale(Glow1, 0.1f);
            ScheduleGlowScale(Glow2, 0.3f);
            ScheduleGlowScale(Glow3, 0.7f);

            ScheduleGlowRotate(GlowMain, 0.0f);
            ScheduleGlowRotate(Glow1, 0.0f);
            ScheduleGlowRotate(Glow2, 0.0f);
            ScheduleGlowRotate(Glow3, 0.0f);
        }
        private void AddMedal()
        {
            var MedalDimension = SpriteAnimationHelper.GetSpriteFrameSize(MedalBaseName,Folder);

            // The medal is centered one frame width from the left and one frame height below the
            // top; a 60x60 medal in a 768-high window is centered at (60, 708).
            var MedalX = MedalDimension.Width;
            var MedalY = CCDirector.SharedDirector.WinSize.Height - MedalDimension.Height;

            var Position = new CCPoint(MedalX,MedalY);

            var MedalAnim = new SpriteFrameRepeatAnimation(MedalBaseName, Folder, MedalMaxFrame, MedalAnimInterval, Position, true);

            var MultiplyingSign = GetSpriteFromImage(ScreenOverlays.GetImagePath("scoreboard_multiplication_sign"));
            var MultDimension = MultiplyingSign.ContentSize;

            // The sign sits flush right of the medal, and the score flush right of the sign, all
            // on the medal's center line.
            MultiplyingSign.PositionX = Position.X + (MedalDimension.Width / 2) + (MultDimension.Width / 2);
            MultiplyingSign.PositionY = Position.Y;

            var GameScore = ScoreKeeper.Instance.TotalScore;
            var Score = NumberSprite.GetNumberWithFourDigits(GameScore);
            Score.PositionX = MultiplyingSign.PositionX + (MultDimension.Width / 2) + Score.Width /2;
            Score.PositionY = Position.Y;

            var FbIcon = new CCSprite(QualifyFilename(FilenameFacebookLogo));
            // The icon's bottom-left corner matches the medal's bottom-left corner.
            FbIcon.PositionX = Position.X - (MedalDimension.Width/2) + FbIcon.ContentSize.Width/2;
            FbIcon.PositionY = Position.Y - (MedalDimension.Height / 2)+ FbIcon.ContentSize.Height/2;
            
            AddChild(MedalAnim, OrderZTrophy);
            AddChild(MultiplyingSign, OrderZTrophy);
            AddChild(Score, OrderZTrophy);
            AddChild(FbIcon, OrderZTrophyFacebook);

            // Each rectangle is its center minus half its size, which assumes centered anchors.
            MedalRegionRects.Add(new CCRect(Position.X - MedalDimension.Width/2,
                                            Position.Y - MedalDimension.Height/2,
                                            MedalDimension.Width,
                                            MedalDimension.Height));

            MedalRegionRects.Add(new CCRect(MultiplyingSign.PositionX - MultDimension.Width / 2,
                                            MultiplyingSign.PositionY - MultDimension.Height / 2,
                                            MultDimension.Width,
                                            MultDimension.Height));

            MedalRegionRects.Add(new CCRect(Score.PositionX - Score.Width / 2,
                                            Score.PositionY - Score.Height / 2,
                                            Score.Width,
                                            Score.Height));

            AssembleMedalRegion();
        }
        private void AssembleMedalRegion()
        {
            // With no rectangles, MedalRegion keeps its previous value.
            if (MedalRegionRects.Count == 0)
            {
                return;
            }

            // The first rectangle seeds the bounds; the loop visits it again without changing
            // them.
            var FirstRect = MedalRegionRects[0];

            var minX = FirstRect.LowerLeft.X;
            var maxX = FirstRect.UpperRight.X;
            var minY = FirstRect.LowerLeft.Y;
            var maxY = FirstRect.UpperRight.Y;

            foreach (var rect in MedalRegionRects)
            {
                var SampleMinX = rect.LowerLeft.X;
                var SampleMaxX = rect.UpperRight.X;
                var SampleMinY = rect.LowerLeft.Y;
                var SampleMaxY = rect.UpperRight.Y;

                if (SampleMinX < minX)
                {
                    minX = SampleMinX;
                }
                if (SampleMinY < minY)
                {
                    minY = SampleMinY;
                }
                if (SampleMaxX > maxX)
                {
                    maxX = SampleMaxX;
                }
                if (SampleMaxY > maxY)
                {
                    maxY = SampleMaxY;
                }

            }

            // Union of all rectangles; spans of X 30-90 and 95-120 with Y 680-740 and 690-730 give
            // origin (30, 680) and size 90x60.
            MedalRegion = new CCRect(minX, minY, maxX - minX, maxY - minY);

        }
        private void ScheduleGlowScale(CCNode node, float delay)
        {
            // The delay only offsets the first pulse; after that ScaleGlowUp and ScaleGlowBack
            // chain each other without end.
            Action<float> ScaleUp = (dt) =>
            {

                ScaleGlowUp(node);
            };

            ScheduleOnce(ScaleUp, delay);
        }
        private void ScheduleGlowRotate(CCNode node, float delay)
        {
            // A new action is built for each node, turning 2 degrees every 1.1 seconds forever.
            var RotateBy = new CCRotateBy(DurationGlowEffect, AngleGlowEffect);
            var rotateForever = new CCRepeatForever(RotateBy);

            Action<float> RotateUp =
                (dt) =>
                {
                    node.RunAction(rotateForever);
                };
            ScheduleOnce(RotateUp, delay);
        }

        private void OnButtonPressed(object sender)
        {
            // The intro plays only on a release build's first run: music stops and the intro
            // loader replaces the scene at once, with no fade.
            if (ModeHelper.IsRelease && Data.FirstRun)
            {
                Sound.StopBackgroundMusic();
                Director.ReplaceScene(SceneHelper.Create(new IntroToGameLoadingLayer()));
                LoadFirstStage = true;
            }
            else
            {
                var transitionTo = new GameLoadingLayer();
                var transitionToScene = SceneHelper.Create(transitionTo);

                var fadeColor = new CCColor3B(Microsoft.Xna.Framework.Color.WhiteSmoke);

                var sceneTransition = new CCTransitionFade(DurationSceneFadeOut, transitionToScene, fadeColor);


                var director = CCDirector.SharedDirector;
                // Sets the global frame interval to 1/48 second, which stays in effect for every
                // later scene.
                director.AnimationInterval = 1.0 / 48;
                director.ReplaceScene(sceneTransition);

            }


        }

        private void ScaleGlowUp(CCNode node)
        {
            // CCScaleTo is absolute, so the node oscillates between 1.05 and about 0.952 rather
            // than returning to 1.
            StartScaleAnimation(node, ScaleGlowEffect, ScaleGlowBack);
        }
        private void ScaleGlowBack(CCNode node)
        {
            StartScaleAnimation(node, 1 / ScaleGlowEffect, ScaleGlowUp);
        }
        private void StartScaleAnimation(CCNode node, float scale, Action<CCNode> selector)
        {
            var ScaleGlow = new CCScaleTo(DurationGlowEffect, scale);
            // When the scale finishes, CCCallFuncN passes the node to the selector, which starts
            // the opposite pulse.
            var SelectorCall = new CCCallFuncN(selector);
            var Sequence = new CCSequence(ScaleGlow, SelectorCall);

            node.RunAction(Sequence);
        }
        #endregion

        public override void OnExitTransitionDidStart()
        {
            base.OnExitTransitionDidStart();

            // On exit the current music keeps playing unless sound effects are off; textures
            // tagged BodyType.None are cleared, including the medal sheet that GetSpriteFrameSize
            // caches.
            GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnExit());
            if (!GameData.SharedData.SoundFxOn) GameSounds.SharedGameSounds.StopBackgroundMusic();
            CacheManager.ClearAllTexturesByBodyType(BodyType.None);
        }
        public override void OnEnterTransitionDidFinish()
        {
            CCLog.Log("OnEnterTransitionDidFinish");
            base.OnEnterTransitionDidFinish();
            // Switches to the title music, then stops it at once when SoundFxOn is false, so that
            // setting governs music here too.
            GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnEnter());
            if (!GameData.SharedData.SoundFxOn) GameSounds.SharedGameSounds.StopBackgroundMusic();
        }
        #region IBackGroundSound implementation

        /// <summary>
        /// Virtual so a subclass can choose different music for entry and exit.
        /// </summary>
        public virtual BackGroundMusicCommand GetMusicCommandOnEnter()
        {
            CCLog.Log("Set ChangeToTitle Command");
            return BackGroundMusicCommand.ChangeToTitle;
        }

        public virtual BackGroundMusicCommand GetMusicCommandOnExit()
        {
            return BackGroundMusicCommand.KeepCurrent;
        }

        #endregion
    }
}
