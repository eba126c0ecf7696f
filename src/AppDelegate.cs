/*
 * Sets up the Cocos2D application when it launches and pauses or resumes the director and
 * background music as the app leaves or returns to the foreground. On launch it reads and clears
 * the first-run flag in GameData, configures the director, pushes an intro sequence chosen by that
 * flag, sets the design resolution, and then runs the scene popped from the intro manager. Whether
 * music was paused is stored in CCUserDefault, so returning to the foreground restarts only music
 * that going to the background stopped.
 */
namespace Alien
{
	using Cocos2D;
	using CocosDenshion;
	using Microsoft.Xna.Framework;
	using Microsoft.Xna.Framework.Graphics;

	public class AppDelegate : CCApplication
	{

		#region Variables

		public const float DesignResGameplayWidth = 1024f;
		public const float DesignResGameplayHeight = 576f;
		public const float DesignResIntroWidth = 512f;
		public const float DesignResIntroHeight = 288f;
		private const string MusicWasPausedKey = "MusicWasPausedKey";

		/// <summary>
		/// Backed by CCUserDefault and flushed on every write, so the flag is saved to storage at
		/// once; it reads false when it was never set.
		/// </summary>
		private bool MusicWasPaused
		{
			get
			{
				return CCUserDefault.SharedUserDefault.GetBoolForKey(MusicWasPausedKey, false);
			}
			set
			{
				CCUserDefault.SharedUserDefault.SetBoolForKey(MusicWasPausedKey, value);
				CCUserDefault.SharedUserDefault.Flush();
			}
		}

		#endregion

		#region Constructors

		public AppDelegate (Game game, GraphicsDeviceManager graphics)
			: base(game, graphics)
		{
			// Stores this instance in the static shared-application field that Cocos2D reads.
			CCApplication.s_pSharedApplication = this;
		}

		#endregion

		#region Methods

		public override bool InitInstance ()
		{
			return base.InitInstance();
		}
		public override bool ApplicationDidFinishLaunching()
		{
			CCDirector director = CCDirector.SharedDirector;
			GameData gameData = GameData.SharedData;
			IntroManager introManager = IntroManager.Instance;


			// The local copy keeps the original value, so this launch still takes the first-run
			// path after GameData.FirstRun is set to false.
			bool firstRun = gameData.FirstRun;
			if (firstRun)
			{
				gameData.FirstRun = false;
			}

			// Order matters: RunFirstScene pops from the intro manager, so InitIntroManager must
			// push its entry first.
			InitCCDirector(director);
			InitIntroManager(introManager, firstRun);
			InitDesignResolution();
			RunFirstScene(director, introManager);
			return true;
		}

		public override void ApplicationDidEnterBackground ()
		{
			CCDirector.SharedDirector.Pause ();

			// Music is flagged only if it was actually playing, so returning to the foreground
			// does not start music that was off.
			if (CCSimpleAudioEngine.SharedEngine.IsBackgroundMusicPlaying())
			{
				CCSimpleAudioEngine.SharedEngine.PauseBackgroundMusic();
				MusicWasPaused = true;
			}
		}

		public override void ApplicationWillEnterForeground ()
		{
			CCDirector.SharedDirector.Resume ();

			if (MusicWasPaused)
			{
				CCSimpleAudioEngine.SharedEngine.ResumeBackgroundMusic();
				MusicWasPaused = false;
			}
		}

		private static void InitCCDirector(CCDirector director)
		{
			director.SetOpenGlView();
			director.Projection = CCDirectorProjection.Projection2D;
			// 1.0 / 48.0 is about 0.0208 seconds per frame, which targets 48 frames per second.
			director.AnimationInterval = 1.0 / 48.0;
		}

		private static void InitIntroManager(IntroManager manager, bool firstRun)
		{
			// The first run pushes the sequence from IntroFactory.GetAllToGame, and every later
			// run pushes GetLogoToGame.
			if (firstRun)
			{
				manager.Push(IntroFactory.GetAllToGame());
			}
			else
			{
				manager.Push(IntroFactory.GetLogoToGame());
			}
		}

		private static void InitDesignResolution()
		{
			ResolutionManager.SetDesignResolution(true);
		}

		private static void RunFirstScene(CCDirector director, IntroManager mgr)
		{
			// Pops the entry pushed by InitIntroManager and makes its scene the director's first
			// running scene.
			director.RunWithScene(mgr.Pop().GetScene());
		}

		#endregion
	}
}
