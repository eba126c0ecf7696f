/*
 * Builds the game menu scene and coordinates its layers: a level map, a selection column, a stages
 * grid, options, a remove-ads button layer and an optional back button. Each GetScene overload
 * constructs a controller, which gathers shared singletons and runs Init to add the layers and
 * pick the first view. Layer callbacks come back into this controller. It removes one layer's
 * nodes, zooms the level map in or out around a per-level anchor, and adds the next layer's nodes
 * once the zoom action ends. ZoomedIn and LevelSelected are the shared state that keeps zooming
 * and the stages view in step.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class GameMenuController : IGameMenuSelectionPressed
	{
		/// <summary>
		/// Set by the handler registered in the static constructor. When true during Init, the menu
		/// opens on the forest stages and later returns to the level map, and
		/// ShowForestLevelCompleted clears it.
		/// </summary>
		public static bool ForestLevelWasCleared { get; set; }

		private GameMenuController (bool backEnabled, bool showStages)
			: this(backEnabled, showStages, 0)
		{
		}

		/// <summary>
		/// Fields are assigned before Init because Init reads ShouldEnabledBack, ShouldShowStages
		/// and LevelSelected, and the stages layer reads LevelSelected back through this
		/// controller.
		/// </summary>
		private GameMenuController(bool backEnabled, bool showStages, int levelSelected)
		{
			ShouldEnabledBack = backEnabled;
			ShouldShowStages = showStages;
			LevelSelected = levelSelected;
			DefaultAnchor = new CCPoint (0.5f, 0.5f);

			Data = GameData.SharedData;
			Loader = GameLoader.Instance;
			Director = CCDirector.SharedDirector;

			Init ();
		}

		public static CCScene GetScene()
		{
			return GetScene(false, false);
		}

		public static CCScene GetScene(bool backEnabled, bool showStages)
		{
			var controller = new GameMenuController (backEnabled, showStages);
			return controller.Scene;
		}

		public static CCScene GetScene(bool backEnabled, bool showStages, int levelSelected)
		{
			var controller = new GameMenuController (backEnabled, showStages, levelSelected);
			return controller.Scene;
		}

		#region Fields and Properties

		/// <summary>
		/// These ints are the keys of Anchors and the Tag values on the level buttons, which the
		/// level layer passes back to OnLevelNodePressed.
		/// </summary>
		public static int TagLevelForest
		{
			get{ return LevelExtension.FromEnum(Level.Forest);}
		}

		public static int TagLevelIce 
		{
			get { return LevelExtension.FromEnum(Level.Ice); }
		}

		public static int TagLevelVolcano
		{
			get { return LevelExtension.FromEnum(Level.Volcano); }
		}

		public static int TagLevelMachine
		{
			get { return LevelExtension.FromEnum(Level.Machine); }
		}

		public static int TagLevelDesert
		{
			get { return LevelExtension.FromEnum(Level.Desert); }
		}

		private CCScene Scene { get; set; }
		private bool ShouldEnabledBack { get; set; }
		private bool ShouldShowStages { get; set; }
		private bool ZoomedIn { get; set; }
		private GameMenuLayer SelectionLayer { get; set; }
		private GameMenuLayer StagesLayer { get; set; }
		private GameMenuLayer BackLayer { get; set; }
		private GameMenuLayer LevelLayer { get; set; }
		private GameMenuLayer OptionLayer { get; set; }
		private GameMenuRemoveAdsLayer RemoveAdsLayer { get; set; }
		private GameData Data { get; set; }
		private GameLoader Loader { get; set; }
		private CCDirector Director { get; set; }
		private CCPoint DefaultAnchor { get; set; }
		public int LevelSelected { get; set; }
		#endregion

		#region Static Fields

		/// <summary>
		/// Normalized anchor on the level layer for zooming into each level. For example, the
		/// forest anchor (0.25, 0.5) keeps the point a quarter across and halfway up fixed while
		/// the map scales to 3x.
		/// </summary>
		public static readonly Dictionary<int, CCPoint> Anchors;

		static GameMenuController()
		{
			var dictionary = new Dictionary<int, CCPoint> ();
			dictionary.Add (TagLevelForest, new CCPoint (0.25f, 0.5f));
			dictionary.Add (TagLevelIce, new CCPoint (0.35f, 0.9f));
			dictionary.Add (TagLevelVolcano, new CCPoint (0.99f, 0.9f));
			dictionary.Add (TagLevelMachine, new CCPoint (0.05f, 0.125f));
			dictionary.Add (TagLevelDesert, new CCPoint (0.625f, 0.45f));

			Anchors = dictionary;

			// The handler is registered only while the first level is still uncleared. When
			// GameData invokes LevelsUnlockedHandlers, it sets ForestLevelWasCleared for the next
			// menu that is built.
			if(!GameData.SharedData.FirstLevelCleared)
				GameData.LevelsUnlockedHandlers += () => { GameMenuController.ForestLevelWasCleared = true; }; 
		}

		#endregion
		#region Z-Order Fields

		/// <summary>
		/// The level and option layers draw at -1, behind the selection, stages, remove-ads and
		/// back layers at 0.
		/// </summary>
		private const int OrderZLevelLayer = -1;
		private const int OrderZOptionLayer = -1;
		private const int OrderZStagesLayer = 0;
		private const int OrderZRemoveAdsLayer = 0;
		private const int OrderZBackLayer = 0;
		private const int OrderZSelectionLayer = 0;

		#endregion

		#region Animation Fields

		/// <summary>
		/// Zoom-in scales the level layer to 3x over 0.2 seconds; zoom-out returns it to 1 over the
		/// same time.
		/// </summary>
		private const float ScaleDuration = 0.2f;
		private const float ScaleInAmount = 3f;

		#endregion

		/// <summary>
		/// Layers join the scene before any AddNodes call. On the forest-cleared path the early
		/// return skips the back button and the stage choice below. Otherwise, while the first
		/// level is uncleared, the menu always opens on the forest stages, whatever
		/// ShouldShowStages and LevelSelected say.
		/// </summary>
		private void Init()
		{
			Scene = new CCScene ();
			LevelLayer = new GameMenuLevelLayer (OnLevelNodePressed);
			SelectionLayer = new GameMenuSelectionLayer (this);
			StagesLayer = new GameMenuStagesLayer (this, OnStageNodePressed);
			BackLayer = new GameMenuBackLayer (OnBackNodePressed);
			RemoveAdsLayer = new GameMenuRemoveAdsLayer (OnRemoveAdsNodePressed);
			OptionLayer = new GameMenuOptionLayer();

			Scene.AddChild (LevelLayer, OrderZLevelLayer);
			Scene.AddChild (SelectionLayer, OrderZSelectionLayer);
			Scene.AddChild (StagesLayer, OrderZStagesLayer);
			Scene.AddChild (OptionLayer, OrderZOptionLayer);
			Scene.AddChild(RemoveAdsLayer, OrderZRemoveAdsLayer);
			Scene.AddChild (BackLayer, OrderZBackLayer);

			// The selection, level and remove-ads nodes are added first; ShowStages may remove the
			// level and remove-ads nodes again right after.
			SelectionLayer.AddNodes ();
			LevelLayer.AddNodes ();
			RemoveAdsLayer.AddNodes ();

			if (ForestLevelWasCleared) 
			{
				ShowForestLevelCompleted ();
				return;
			}

			if(ShouldEnabledBack)
				BackLayer.AddNodes();
			
			if(!GameData.SharedData.FirstLevelCleared)
				ShowStages(TagLevelForest);
			else if(ShouldShowStages)
				ShowStages(LevelSelected);
		}

		private void ShowForestLevelCompleted()
		{
			ShowStages (TagLevelForest);
			// After one second this runs the same path as the stages selection button, zooming out
			// and restoring the level map.
			LevelLayer.ScheduleOnce (dt => OnSelectionStagesNodePressed (), 1);
			ForestLevelWasCleared = false;
		}

		/// <summary>
		/// LevelSelected is set before zooming because the zoom reads it to pick the anchor and the
		/// stages layer reads it for its items.
		/// </summary>
		private void ShowStages(int level)
		{    
			LevelSelected = level;
			LevelLayer.RemoveNodes ();
			RemoveAdsLayer.RemoveNodes();
			ZoomInWithoutAnimation (new CCCallFuncN (AddStageNodes));
		}

		public void OnBackNodePressed()
		{
			if (Director.CanPopScene)
				Director.PopScene ();
		}

		public void OnLevelNodePressed(int levelSelected)
		{
			LevelSelected = levelSelected;
			LevelLayer.RemoveNodes ();
			RemoveAdsLayer.RemoveNodes ();
			ZoomInWithAnimation 
			(
				new CCCallFuncN(AddStageNodes)
			);
		}

		/// <summary>
		/// Pops the menu scene first, then asks the loader to load the chosen level and stage.
		/// </summary>
		public void OnStageNodePressed(int level, int stage)
		{
			if (Director.CanPopScene)
				Director.PopScene ();

			Loader.TryLoadWithAd (level, stage);
		}

		/// <summary>
		/// Starts a purchase of "remove_ad" only while ads are enabled; otherwise the press does
		/// nothing.
		/// </summary>
		public void OnRemoveAdsNodePressed()
		{
			if (Data.AdEnabled)
			{
				IabHelper.Instance.Purchase ("remove_ad");
			}
		}

		#region Zoom Methods

		/// <summary>
		/// A level with no entry in Anchors leaves anchor at its default value. The follow-up
		/// action runs only after the scale finishes, and ZoomedIn is set at once, so a second call
		/// during the animation does nothing.
		/// </summary>
		private void ZoomInWithAnimation(CCFiniteTimeAction actionAfterZooming)
		{
			CCPoint anchor;
			Anchors.TryGetValue (LevelSelected, out anchor);

			if (!ZoomedIn) { 
				var zoomIn = new CCScaleTo (ScaleDuration, ScaleInAmount);
				var sequence = new CCSequence (zoomIn, actionAfterZooming);
				LevelLayer.AnchorPoint = anchor;
				LevelLayer.RunAction (sequence);
				ZoomedIn = true;
			}
		}

		/// <summary>
		/// Uses the same anchor lookup as the animated version, but sets Scale immediately and runs
		/// the follow-up as a single action.
		/// </summary>
		private void ZoomInWithoutAnimation(CCAction actionAfterZooming)
		{
			CCPoint anchor;
			Anchors.TryGetValue (LevelSelected, out anchor);

			if (!ZoomedIn)
			{ 
				LevelLayer.AnchorPoint = anchor;
				LevelLayer.Scale = ScaleInAmount;
				LevelLayer.RunAction (actionAfterZooming);
				ZoomedIn = true;
			}
		}

		/// <summary>
		/// The anchor returns to DefaultAnchor only after the scale-out completes; then the
		/// follow-up runs.
		/// </summary>
		private void ZoomOutWithAnimation(CCFiniteTimeAction actionAfterZooming)
		{
			if (ZoomedIn) 
			{
				var zoomOut = new CCScaleTo (ScaleDuration, 1);
				var restoreAnchor = new CCCallFuncN (node => LevelLayer.AnchorPoint = DefaultAnchor);
				var sequence = new CCSequence (zoomOut, restoreAnchor, actionAfterZooming);
				LevelLayer.RunAction (sequence);
				ZoomedIn = false;
			}
		}

		#endregion

		#region Add Node Methods

		/// <summary>
		/// The CCNode parameter lets these methods serve as CCCallFuncN targets; direct calls pass
		/// null because the parameter is unused.
		/// </summary>
		private void AddLevelNodes(CCNode node)
		{
			LevelLayer.AddNodes ();
		}

		private void AddStageNodes(CCNode node)
		{
			StagesLayer.AddNodes ();
		}

		private void AddOptionNodes(CCNode node)
		{
			OptionLayer.AddNodes ();
		}

		private void AddRemoveAdsNodes(CCNode node)
		{
			RemoveAdsLayer.AddNodes ();
		}

		#endregion
		#region Implement IGameMenuSelectionPressed

		/// <summary>
		/// When zoomed in, the level nodes come back only at the end of the zoom-out. The
		/// remove-ads nodes are added immediately in either case.
		/// </summary>
		public void OnSelectionStagesNodePressed()
		{
			OptionLayer.RemoveNodes ();
			StagesLayer.RemoveNodes ();

			if (ZoomedIn)
			{
				ZoomOutWithAnimation (new CCCallFuncN (AddLevelNodes));
			}
			else
			{
				AddLevelNodes (null);
			}

			AddRemoveAdsNodes (null);
		}

		/// <summary>
		/// Stops the background music and replaces the menu scene with the intro loading scene.
		/// </summary>
		public void OnSelectionIntroNodePressed()
		{
			GameSounds.SharedGameSounds.StopBackgroundMusic ();
			Director.ReplaceScene (SceneHelper.Create(new IntroLoadingLayer ()));
		}

		/// <summary>
		/// Options appear after any zoom-out finishes; the remove-ads nodes are left as they are.
		/// </summary>
		public void OnSelectionOptionNodePressed()
		{
			LevelLayer.RemoveNodes ();
			StagesLayer.RemoveNodes ();

			if (ZoomedIn)
			{
				ZoomOutWithAnimation (new CCCallFuncN (AddOptionNodes));
			}
			else
			{
				AddOptionNodes (null);
			}
		}

		#endregion
	}
}
