/*
 * Runs one playable stage. It builds a scene from this layer plus stats, pause and start-button
 * overlays. After the start button (and the first-time tap tutorial), it steps the Box2D world
 * each tick and moves each game object to its body's position, while a countdown timer feeds the
 * stage stats. The game ends when a fragment is collected or time runs out; both paths stop
 * scheduling and show the scoreboard once. OnCreatedBox2DBodies must have set Stage before
 * OnEnter, because pause resolution reads Stage.Stats.
 */
using System.Collections.Generic;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
	public class GameLayer : CacheManagedCCLayer, IStageStatsPublisher, IScoreboardChangePublisher, IBackgoundSound
	{
		/// <summary>
		/// Z order of the Stage inside this layer; the private orders below place sibling layers in
		/// the scene, where higher values draw on top, so the scoreboard (-2) covers the stats (-3)
		/// but sits under the pause, tutorial and start layers (-1).
		/// </summary>
		public const int StageOrderZ = 200;

		const int GameLayerOrderZ = -4;

		const int StageStatsLayerOrderZ = -3;

		const int ScoreboardLayerOrderZ = -2;

		const int PauseButtonLayerOrderZ = -1;

		const int TutorialLayerOrderZ = -1;

		const int StartbuttonLayerOrderZ = -1;

		const int GameLoadingLayerOrderZ = 0;

		const string FilenameStarEffect = "star_effect";

		/// <summary>
		/// Points at the most recently constructed layer.
		/// </summary>
		public static GameLayer Instance { get; private set; }

		public Stage Stage { get; private set; }

		public BackGroundsCollection BGLayer { get; private set; }

		public CCTexture2D TextureStar { get; private set; }

		public bool GamePaused { get; private set; }

		GameData Data { get; set; }

		GameTimeCounter Counter { get; set; }

		b2World World { get; set; }

		bool ScoreboardShowing { get; set; }

		bool GameStarted { get; set; }

		/// <summary>
		/// Only a fragment pickup sets this; a time-out leaves it false, so GameResumable relies on
		/// HasTimeLeft to stop the clock in that case.
		/// </summary>
		bool GameEnded { get { return Stage.Stats.FragmentCollected; } }

		/// <summary>
		/// Gates the timer and collection callbacks: both are ignored before the start button (or
		/// tutorial) and after either ending.
		/// </summary>
		bool GameResumable { get { return Stage.Stats.HasTimeLeft && GameStarted && !GameEnded; } }

		public delegate void StageStatsChangeHandler(StageStats stats);

		public delegate void ScoreboardChangeHandler(bool showing);

		public delegate void OnSceneCreated(CCScene scene);

		event StageStatsChangeHandler stageStatsChangeHandlers;

		event ScoreboardChangeHandler scoreboardChangeHandlers;

		/// <summary>
		/// The level loader returns the game layer with its Stage already set, because the overlay
		/// layers read layer.Stage.Stats at construction.
		/// </summary>
		public static CCScene GetScene(int level, int stage)
		{
			CCScene scene = new CCScene();
			GameLayer layer = LevelLoader.LoadLevel(level, stage, Character.GetCharacterByNumber(1));

			StageStatsLayer sslayer = new StageStatsLayer(layer, layer.Stage.Stats);
			PauseButtonLayer pblayer = new PauseButtonLayer(layer, layer.OnPauseStateChanged);
			StartButtonLayer startButtonLayer = new StartButtonLayer(layer.OnStartButtonPressed);

			scene.AddChild(layer, GameLayerOrderZ);

			scene.AddChild(sslayer, StageStatsLayerOrderZ);
			scene.AddChild(pblayer, PauseButtonLayerOrderZ);
			scene.AddChild(startButtonLayer, StartbuttonLayerOrderZ);

			return scene;
		}

		/// <summary>
		/// With a null selector the scene is never built.
		/// </summary>
		public static void LoadScene(int level, int stage, OnSceneCreated selector)
		{
			if (selector != null) {
				selector(GetScene(level, stage));
			}
		}

		public override List<string> OnLoadSprites(List<string> spriteNames)
		{
			// Registers the star effect image so the cache manager loads it alongside the layer's
			// other sprites.
			spriteNames.Add(GameCollectable.GetImagePath(FilenameStarEffect));

			return spriteNames;
		}

		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
		{
			return spriteFrameNames;
		}

		public override void OnEnterTransitionDidFinish()
		{
			base.OnEnterTransitionDidFinish();
			// The level-specific music command always runs first, then music is stopped if the
			// sound setting is off.
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnEnter());
			if(!GameData.SharedData.SoundFxOn)
				GameSounds.SharedGameSounds.StopBackgroundMusic ();
		}

		public override void OnExit()
		{
			base.OnExit();
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnExit());
		}

		public BackGroundMusicCommand GetMusicCommandOnEnter()
		{
			switch (GameData.SharedData.PlayingLevel) {
			case LevelCollection.Level1: return BackGroundMusicCommand.ChangeToBirdsBG;
			case LevelCollection.Level2: return BackGroundMusicCommand.ChangeToWindBG;
			case LevelCollection.Level3: return BackGroundMusicCommand.ChangeToVolcanoBG;
			case LevelCollection.Level4: return BackGroundMusicCommand.ChangeToDesertBG;
			case LevelCollection.Level5: return BackGroundMusicCommand.ChangeToMachineBG;
			// Unknown levels fall back to the level 1 birds track.
			default: return BackGroundMusicCommand.ChangeToBirdsBG;
			}
		}

		public BackGroundMusicCommand GetMusicCommandOnExit()
		{
			return BackGroundMusicCommand.KeepCurrent;
		}
			
		public GameLayer(b2World newWorld)
		{
			Instance = this;
			Data = GameData.SharedData;

			World = newWorld;
			// Box2D contacts reach this layer only through these two callbacks.
			World.SetContactListener (new ContactListener(OnCrystalCollected, OnFragmentCollected));

			BGLayer = new BackGroundsCollection ();
			AddChild (BGLayer);
			InitBasedOnDevice ();

			Position = CCPoint.Zero;
			AnchorPoint = CCPoint.Zero;
			TouchEnabled = false;
			AccelerometerEnabled = false;

			Logger.PrintBreak(GetType(), "New game layer");
		}

		/// <summary>
		/// Called once bodies exist; until then Stage is null and most methods would fail.
		/// </summary>
		public void OnCreatedBox2DBodies(Stage stage, IZoomTarget firstTarget)
		{
			Stage = stage;
			AddChild(Stage, StageOrderZ);

			CacheManager.AddTexture(GameCollectable.GetImagePath(FilenameStarEffect), RAMPriority.High, false);
			TextureStar = CacheManager.GetTexture(GameCollectable.GetImagePath(FilenameStarEffect));

			LoadAssetsIntoCache();

			SetupTimeCounter();
			SetupFollowCamera(firstTarget);

			// A zero-length step places every sprite at its body's position before the first
			// frame, without advancing the simulation.
			Tick(0f);

			Stage.OnCreate();
		}

		public override void OnEnter()
		{
			base.OnEnter();

			// On first entry GamePaused is false, so this resumes, but the timer stays unscheduled
			// until GameStarted becomes true.
			ResolvePauseState();
		}


		void SetupAudio()
		{
		}

		void SetupTimeCounter()
		{
			StageStats stats = Stage.Stats;
			Counter = new GameTimeCounter(stats.TimeLeftSeconds, stats.SubSecond, OnTimeEnded, OnTimeUpdated);
		}

		void SetupFollowCamera(IZoomTarget firstTarget)
		{
			Stage.Content.SetupFollowCamera(firstTarget);
		}

		void InitBasedOnDevice()
		{
		}


		/// <summary>
		/// Called from every resume, so the countdown restarts after a pause only while the game is
		/// still resumable.
		/// </summary>
		void StartTimeIfGameIsResumable()
		{
			if (GameResumable)
				Schedule(Counter.Update);
		}

		void OnStartButtonPressed()
		{
			TouchEnabled = true;

			Stage.Content.GameStart();

			// Show a tutorial layer before starting if it's first time player
			if (!Data.TutorialTapShown)
			{
				Data.TutorialTapShown = true;

				// Keeps the clock and pickups inert until the tutorial's dismissal calls
				// StartGame.
				GameStarted = false;
				AddTutorialTapLayer();
			}
			else
			{
				StartGame();
			}
		}

		void OnPauseStateChanged(bool paused)
		{
			GamePaused = paused;
			ResolvePauseState();
		}

		void ResolvePauseState()
		{
			if (GamePaused)
				PauseGame();
			else
				ResumeGame();
		}

		void OnTutorialDismissed()
		{
			StartGame();
		}

		void OnCrystalCollected()
		{
			if (GameResumable)
			{
				// Crystals touched before start or after the end are not counted.
				Stage.Stats.CrystalsCollected++;
				NotifyStageStatsChangeHandlers();
			}
		}

		void OnFragmentCollected()
		{
			if (GameResumable)
			{
				// The order matters: freezing the camera and pausing happen before EndGame sets
				// FragmentCollected, which then makes GameResumable false so repeat contacts are
				// ignored.
				Stage.Content.ZoomFollow.Stop();
				PauseGame();
                GameSounds.SharedGameSounds.StopBackgroundMusic();
				EndGame(true);
			}
		}

		void OnTimeUpdated(int secondsLeft, int subSecond)
		{
			// Copies the counter's values into the stats so subscribers and the scoreboard see the
			// current time.
			Stage.Stats.TimeLeftSeconds = secondsLeft;
			Stage.Stats.SubSecond = subSecond;
			NotifyStageStatsChangeHandlers();
		}

		void OnTimeEnded()
		{
			EndGame(false);
		}

		void StartGame()
		{
			GameStarted = true;

			Schedule(Tick);

			ResumeGame();

			Stage.OnStart();
		}

		/// <summary>
		/// Unschedules both the physics tick and the countdown, so nothing moves behind the
		/// scoreboard.
		/// </summary>
		void EndGame(bool fragmentCollected)
		{
			Stage.Stats.FragmentCollected = fragmentCollected;
			Unschedule(Tick);
			Unschedule(Counter.Update);
			ShowScoreboardIfNotAlready();

			RemoveTutorialSwipeLayer();

			GameSounds.SharedGameSounds.StopAllSoundEffects();
			Stage.Stop();
		}

		public void PauseGame()
		{
			ScheduleHelper.PauseRecursively(this);
			Stage.Pause();
		}

		public void ResumeGame()
		{
			// The countdown is scheduled before resuming so it runs under the same resumed
			// schedulers as Tick.
			StartTimeIfGameIsResumable();

			ScheduleHelper.ResumeRecursively(this);
			Stage.Resume();
		}

		void ShowScoreboardIfNotAlready()
		{
			// Prevents a second scoreboard if both ending paths fire; touches are disabled so the
			// stage ignores input underneath.
			if (!ScoreboardShowing)
			{
				CCScene parent = CCDirector.SharedDirector.RunningScene;
				ScoreboardLayer layer = new ScoreboardLayer(Stage.Stats);

				parent.AddChild(layer, ScoreboardLayerOrderZ);
				TouchEnabled = false;

				ScoreboardShowing = true;
				NotifyScoreboardChangeHandlers();
			}
		}

		void NotifyStageStatsChangeHandlers()
		{
			if (stageStatsChangeHandlers != null)
				stageStatsChangeHandlers(Stage.Stats);
		}

		void NotifyScoreboardChangeHandlers()
		{
			if (scoreboardChangeHandlers != null)
				scoreboardChangeHandlers(ScoreboardShowing);
		}

		public void SubscribeStageStats(StageStatsChangeHandler handler)
		{
			stageStatsChangeHandlers += handler;
		}

		public void SubcribeScoreboardChange(ScoreboardChangeHandler handler)
		{
			scoreboardChangeHandlers += handler;
		}

		void AddTutorialTapLayer()
		{
			TutorialTapLayer layer = new TutorialTapLayer(OnTutorialDismissed);
			CCScene parent = CCDirector.SharedDirector.RunningScene;
			parent.AddChild(layer, TutorialLayerOrderZ);
		}

		/// <summary>
		/// Held so EndGame can remove the swipe hint if it is still showing.
		/// </summary>
		CCLayer tutorialSwipeLayer;

		/// <summary>
		/// The float parameter gives it the shape of a scheduled callback.
		/// </summary>
		public void AddTutorialSwipeLayer(float dt)
		{
			tutorialSwipeLayer = new TutorialSwipeLayer ();
			CCScene parent = CCDirector.SharedDirector.RunningScene;
			parent.AddChild(tutorialSwipeLayer, TutorialLayerOrderZ);
		}

		void RemoveTutorialSwipeLayer()
		{
			// Only a layer still in the scene is removed; otherwise the reference is kept.
			if (tutorialSwipeLayer != null && tutorialSwipeLayer.IsRunning) {
				tutorialSwipeLayer.RemoveFromParent ();
				tutorialSwipeLayer = null;
			}
		}

		void Tick(float dt)
		{
			// Box2D step with 8 velocity and 3 position iterations per tick.
			World.Step(dt, 8, 3);

			for (b2Body b = World.BodyList; b != null; b = b.Next)
			{
				// Bodies without user data are skipped; any other user data must be an IGameObject
				// or the cast throws.
				if (b.UserData != null)
				{
					((IGameObject)b.UserData).SetPositionAndAngle(b.Position.x * Constants.PtmRatio, b.Position.y * Constants.PtmRatio, -1 * CCMacros.CCRadiansToDegrees(b.Angle));
				}
			}

			Stage.Content.Character.OnTick();
		}
			
		public override void TouchesBegan(System.Collections.Generic.List<CCTouch> touches)
		{
			// While paused, touches never reach the stage.
			if (GamePaused)
			{
				return;
			}
			Stage.OnTouchesBegan(touches);
		}

		public override void TouchesEnded(System.Collections.Generic.List<CCTouch> touches)
		{
			if (GamePaused)
			{
				return;
			}
			Stage.OnTouchesEnded(touches);
		}

		/// <summary>
		/// The layer asks for high RAM priority but reports that the priority may be changed.
		/// </summary>
		public override RAMPriority GetLayerRAMPriority()
		{
			return RAMPriority.High;
		}

		public override bool GetCanChangeRAMPriority()
		{
			return true;
		}
	}
}
