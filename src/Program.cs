/*
 * Android activity that hosts the game. OnCreate builds GameMain, takes its Android View from the
 * game's services, keeps the screen on, shows the view, and starts the game running
 * asynchronously. OnResume resumes the game layer, connects billing, optionally starts a pending
 * level load, toggles music, and publishes this activity in the static GameActivity field. OnPause
 * clears caches unless a level load is pending, pauses the game layer, disconnects billing, and
 * clears GameActivity. The static ad helpers and the low-memory flag let other code reach the
 * activity state without holding a reference.
 */
using Android.App;
using Android.Content.PM;
using Android.OS;
using Android.Runtime;
using Android.Views;
using Android.Widget;
using Cocos2D;
using Microsoft.Xna.Framework;
using Point = Cocos2D.CCPoint;
using Rectangle = Cocos2D.CCRect;
using Size = Cocos2D.CCSize;

namespace Alien
{
    [Activity(
        Label = "Piko's Adventures",
        MainLauncher = true,
        AlwaysRetainTaskState = true,
        LaunchMode = LaunchMode.SingleInstance,
        ScreenOrientation = ScreenOrientation.Landscape,
        ConfigurationChanges = ConfigChanges.Keyboard | ConfigChanges.KeyboardHidden)]
    public class Program : Microsoft.Xna.Framework.AndroidGameActivity
    {
        /// <summary>
        /// These converter instances are created but never read.
        /// </summary>
        private CCRectConverter RectConverter = new CCRectConverter();
        private CCPointConverter PointConverter = new CCPointConverter();
        private CCSizeConverter SizeConverter = new CCSizeConverter();

        /// <summary>
        /// Set in OnResume and set to null in OnPause, so it is null while the activity is paused.
        /// </summary>
        public static Program GameActivity;
        /// <summary>
        /// Set to true on the first low-memory callback and never reset in this class.
        /// </summary>
        public static bool IsLowRamDevice;

        public static void ShowAd(int level, int stage)
        {
            AdResolver.Instance.ShowAd(level, stage);
        }

        public static void LoadAd()
        {
            // Returns before logging or calling AdResolver when ads are disabled in GameData.
            if (!GameData.SharedData.AdEnabled)
            {
                return;
            }

            CCLog.Log("Loading Ad");
            AdResolver.Instance.LoadAd(GameActivity);
        }

        public GameMain CurrentGame { get; private set; }

        protected override void OnCreate(Bundle savedInstanceState)
        {
            base.OnCreate(savedInstanceState);
            InitGame();
            // Cleared after InitGame so that a newly created activity does not start a pending
            // level load on its first OnResume.
            GameData.SharedData.LoadLevelAfterResume = false;
        }

        protected override void OnResume()
        {
            base.OnResume();
            ResumeDirector();
            ConnectInAppBillingService();
            // A pending load plays the hold and fadeout transition, starts the current loading
            // layer's stage, and then clears the flag so it runs once.
            if (GameData.SharedData.LoadLevelAfterResume)
            {
                CCLog.Log("Loading Level From Program");
                OverridePendingTransition(Resource.Layout.hold, Resource.Layout.fadeout);
                GameLoader.Instance.CurrentLoadingLayer.StartLoadingStage(true);
                GameData.SharedData.LoadLevelAfterResume = false;
            }
            GameSounds.SharedGameSounds.ToggleBackgroundMusic();
            GameActivity = this;
            // Called a second time after the load and music steps; it still returns early while
            // there is no layer or the layer's GamePaused flag is set.
            ResumeDirector();
        }

        protected override void OnPause()
        {
            base.OnPause();
            // Caches are cleared only when no level load is waiting for the next OnResume.
            if (!GameData.SharedData.LoadLevelAfterResume)
            {
                CacheManager.ClearForPause();
            }
            PauseDirector();
            DisconnectInAppBillingService();
            GameActivity = null;
        }

        protected override void OnActivityResult(int requestCode, Result resultCode, Android.Content.Intent data)
        {
            base.OnActivityResult(requestCode, resultCode, data);
            // Forwards every activity result, whatever its request code, to IabHelper.
            IabHelper.Instance.HandleActivityResult(requestCode, resultCode, data);
        }

        public override void OnLowMemory()
        {
            IsLowRamDevice = true;
            CacheManager.ClearForLowMemory();
        }

        private void InitGame()
        {
			CurrentGame = new GameMain();

			// The cast expects GameMain to have registered its Android View under typeof(View).
			View view = (View)CurrentGame.Services.GetService (typeof(View));
			view.KeepScreenOn = true;
			this.SetContentView (view);
			// Asynchronous run lets OnCreate return while the game loop keeps running.
			CurrentGame.Run (GameRunBehavior.Asynchronous);
        }

        private void ResumeDirector()
        {
            GameLayer gameLayer = GameLayer.Instance;
            // A game whose layer has GamePaused set stays paused when the activity resumes.
            if (gameLayer == null || gameLayer.GamePaused)
            {
                return;
            }
            gameLayer.ResumeGame();
        }

        private void PauseDirector()
        {
            GameLayer gameLayer = GameLayer.Instance;
            // Unlike ResumeDirector, this pauses the layer whatever its GamePaused state.
            if (gameLayer == null)
            {
                return;
            }
            gameLayer.PauseGame();
        }

        private void ConnectInAppBillingService()
        {
            IabHelper.Instance.Connect(this);
        }

        private void DisconnectInAppBillingService()
        {
            IabHelper.Instance.Disconnect();
        }
    }
}
