/*
 * Builds the level map. A background sprite is added once in the constructor, and a menu of five
 * level buttons is created on the first AddNodes and reused after that. AddNodes and RemoveNodes
 * attach and detach that menu without destroying it, tracked by NodesAdded, and each AddNodes call
 * refreshes which buttons are enabled from GameData. Pressing a button detaches the menu and
 * passes the button's Tag, one of GameMenuController's level tags, to the delegate supplied by the
 * controller.
 */
using Cocos2D;
using System.Collections.Generic;

namespace Alien
{
	public sealed class GameMenuLevelLayer : GameMenuLayer
	{
		/// <summary>
		/// Receives the Tag of the pressed button, which equals one of GameMenuController's
		/// TagLevel values.
		/// </summary>
		public delegate void OnLevelNodePressed(int levelSelected);

		private const string FilenameBackground = "menu_bg";

		private const string FilenameLevelForest = "menu_level_forest";
		private const string FilenameLevelIce = "menu_level_ice";
		private const string FilenameLevelLava = "menu_level_lava";
		private const string FilenameLevelMachine = "menu_level_machine";
		private const string FilenameLevelDesert = "menu_level_desert";

		private const string FilenameLevelForestPressed = "menu_level_forest_pressed";
		private const string FilenameLevelIcePressed = "menu_level_ice_pressed";
		private const string FilenameLevelLavaPressed = "menu_level_lava_pressed";
		private const string FilenameLevelMachinePressed = "menu_level_machine_pressed";
		private const string FilenameLevelDesertPressed = "menu_level_desert_pressed";

		/// <summary>
		/// There is no forest disabled image: the forest button gets null for it, and
		/// UpdateLevelNodes never disables that button.
		/// </summary>
		private const string FilenameLevelIceDisabled = "menu_level_ice_disabled";
		private const string FilenameLevelLavaDisabled = "menu_level_lava_disabled";
		private const string FilenameLevelMachineDisabled = "menu_level_machine_disabled";
		private const string FilenameLevelDesertDisabled = "menu_level_desert_disabled";


		private const int PaddingUnit = 15;
		private const int BackgroundOrderZ = -1;
		private const int LevelNodesOrderZ = 0;

		/// <summary>
		/// Keyed by level tag so UpdateLevelNodes can find each button. The items are added only
		/// once because creation happens inside the LevelMenu null check.
		/// </summary>
		private Dictionary<int, CCMenuItem> LevelNodes { get; set; }
		private CCMenu LevelMenu { get; set; }
		private OnLevelNodePressed Selector { get; set; }
		private bool NodesAdded { get; set; }

		public override void AddNodes ()
		{
			// The menu sits at the window center, and item positions are relative to it, scaled
			// from half the window size. In an 800x480 window the center is (400, 240), so the
			// forest button lands at x = -154, y = 20.4.
			if (LevelMenu == null) 
			{
				var size = CCDirector.SharedDirector.WinSize;
				LevelMenu = new CCMenu ();
				LevelMenu.PositionX = size.Width / 2;
				LevelMenu.PositionY = size.Height / 2;

				var forest = new CCMenuItemImage (
					MenuScreen.GetImagePath(FilenameLevelForest), 
					MenuScreen.GetImagePath(FilenameLevelForestPressed),
					null, 
					OnLevelPressed
				);
				forest.Tag = GameMenuController.TagLevelForest;
				forest.PositionX = - (LevelMenu.PositionX * 0.385f);
				forest.PositionY = LevelMenu.PositionY * 0.085f;
				LevelMenu.AddChild (forest);
				LevelNodes.Add (forest.Tag, forest);

				var ice = new CCMenuItemImage (
					MenuScreen.GetImagePath(FilenameLevelIce), 
					MenuScreen.GetImagePath(FilenameLevelIcePressed),
					MenuScreen.GetImagePath(FilenameLevelIceDisabled),
					OnLevelPressed);
				ice.Tag = GameMenuController.TagLevelIce;
				ice.PositionX = - (LevelMenu.PositionX * 0.275f);
				ice.PositionY = LevelMenu.PositionY * 0.575f;
				LevelMenu.AddChild (ice);
				LevelNodes.Add (ice.Tag, ice);

				var lava = new CCMenuItemImage (
					MenuScreen.GetImagePath(FilenameLevelLava), 
					MenuScreen.GetImagePath(FilenameLevelLavaPressed), 
					MenuScreen.GetImagePath(FilenameLevelLavaDisabled),
					OnLevelPressed);
				lava.Tag = GameMenuController.TagLevelVolcano;
				lava.PositionX = LevelMenu.PositionX * 0.625f;
				lava.PositionY = LevelMenu.PositionY * 0.525f;
				LevelMenu.AddChild (lava);
				LevelNodes.Add (lava.Tag, lava);

				var machine = new CCMenuItemImage (
					MenuScreen.GetImagePath(FilenameLevelMachine), 
					MenuScreen.GetImagePath(FilenameLevelMachinePressed), 
					MenuScreen.GetImagePath(FilenameLevelMachineDisabled),
					OnLevelPressed);
				machine.Tag = GameMenuController.TagLevelMachine;
				machine.PositionX = -(LevelMenu.PositionX * 0.65f);
				machine.PositionY = -(LevelMenu.PositionY * 0.5f);
				LevelMenu.AddChild (machine);
				LevelNodes.Add (machine.Tag, machine);

				var desert = new CCMenuItemImage (
					MenuScreen.GetImagePath(FilenameLevelDesert), 
					MenuScreen.GetImagePath(FilenameLevelDesertPressed), 
					MenuScreen.GetImagePath(FilenameLevelDesertDisabled),
					OnLevelPressed);
				desert.Tag = GameMenuController.TagLevelDesert;
				desert.PositionX = (LevelMenu.PositionX * 0.225f);
				desert.PositionY = -(LevelMenu.PositionY * 0.1f);
				LevelMenu.AddChild (desert);
				LevelNodes.Add (desert.Tag, desert);

			}

			// NodesAdded keeps LevelMenu from being added as a child twice.
			if (!NodesAdded) 
			{
				AddChild (LevelMenu, LevelNodesOrderZ);
				NodesAdded = true;
			}

			// This runs on every call, not only on creation, so the other levels unlock when the
			// map reappears after the first level is cleared.
			UpdateLevelNodes ();
		}

		/// <summary>
		/// Detaches the menu but keeps it and its items, so AddNodes can reattach them without
		/// rebuilding.
		/// </summary>
		public override void RemoveNodes ()
		{
			if (NodesAdded)
			{
				LevelMenu.RemoveFromParent ();
				NodesAdded = false;
			}
		}

		/// <summary>
		/// The background draws at -1 behind the buttons and is never removed by RemoveNodes, so
		/// the map stays visible while the controller zooms.
		/// </summary>
		public GameMenuLevelLayer(OnLevelNodePressed selector) : base()
		{
			LevelNodes = new Dictionary<int, CCMenuItem> ();
			Selector = selector;

			var bg = GetSpriteFromImage(MenuScreen.GetImagePath(FilenameBackground));
			bg.PositionX = CCDirector.SharedDirector.WinSize.Width / 2;
			bg.PositionY = CCDirector.SharedDirector.WinSize.Height / 2;
			AddChild(bg, BackgroundOrderZ);
		}

		/// <summary>
		/// The forest button is never touched here; the other four follow FirstLevelCleared
		/// together.
		/// </summary>
		private void UpdateLevelNodes()
		{
			if (!GameData.SharedData.FirstLevelCleared) 
			{
				LevelNodes[GameMenuController.TagLevelIce].Enabled=false;
				LevelNodes[GameMenuController.TagLevelVolcano].Enabled=false;
				LevelNodes[GameMenuController.TagLevelDesert].Enabled=false;
				LevelNodes[GameMenuController.TagLevelMachine].Enabled=false;
			} 
			else 
			{
				LevelNodes[GameMenuController.TagLevelIce].Enabled=true;
				LevelNodes[GameMenuController.TagLevelVolcano].Enabled=true;
				LevelNodes[GameMenuController.TagLevelDesert].Enabled=true;
				LevelNodes[GameMenuController.TagLevelMachine].Enabled=true;
			}
		}

		/// <summary>
		/// Detaches the menu before forwarding item.Tag. A sender that is not a CCMenuItemImage
		/// still removes the menu but calls nothing.
		/// </summary>
		private void OnLevelPressed(object sender)
		{
			RemoveNodes ();

			var item = sender as CCMenuItemImage;
			if(item != null)
				Selector (item.Tag);
		} 
	}
}
