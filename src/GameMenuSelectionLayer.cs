/*
 * Builds the right-edge column of three buttons (stages, intro, options) and forwards each press
 * to the IGameMenuSelectionPressed given at construction. GameMenuController is that receiver.
 * Nodes are rebuilt on every AddNodes call with no reuse, and RemoveNodes throws, so the
 * controller adds this layer's nodes once and never removes them.
 */
using System;
using Cocos2D;

namespace Alien
{
	public sealed class GameMenuSelectionLayer : GameMenuLayer
	{
		#region Fields
		#region Image Constants

		private const string FilenameStagesDefault = "menu_stages_default";
		private const string FilenameStagesPressed = "menu_stages_pressed";
		private const string FilenameIntroDefault = "menu_intro_default";
		private const string FilenameIntroPressed = "menu_intro_pressed";
		private const string FilenameOptionDefault = "menu_option_default";
		private const string FilenameOptionPressed = "menu_option_pressed";

		#endregion

		private IGameMenuSelectionPressed Selector { get; set; }
		private CCMenuItem OptionItem { get; set; }
		private CCMenuItem StagesItem { get; set; }
		private bool OptionSelected {get; set;}
		private bool StagesSelected {get; set;}

		#endregion

		public override void AddNodes ()
		{
			var introItem = new CCMenuItemImage 
			(
				MenuScreen.GetImagePath(FilenameIntroDefault), 
				MenuScreen.GetImagePath(FilenameIntroPressed), 
 				OnIntroPressed
			);

			StagesItem = new CCMenuItemImage 
			(
				MenuScreen.GetImagePath(FilenameStagesDefault),
				MenuScreen.GetImagePath(FilenameStagesPressed), 
 				OnStagesPressed
			);

			OptionItem = new CCMenuItemImage 
			(
				MenuScreen.GetImagePath(FilenameOptionDefault), 
				MenuScreen.GetImagePath(FilenameOptionPressed), 
				OnOptionPressed
			);
			// Sizes come from the option item. With an 80-unit height, stages sits 74.25 above and
			// options 74.25 below the centered intro item. The menu goes at the right edge minus
			// half a width, with y = (20 + 120) * 0.825 = 115.5.
			var width = OptionItem.ContentSize.Width;
			var height = OptionItem.ContentSize.Height;
			var offsetYFromCenter = (PaddingUnit + height) * 0.825f;

			StagesItem.PositionY = offsetYFromCenter;
			OptionItem.PositionY = - offsetYFromCenter;

			var menu = new CCMenu (StagesItem, introItem, OptionItem);
			menu.PositionX = CCDirector.SharedDirector.WinSize.Width - (width / 2);
			menu.PositionY = (2 * PaddingUnit + (height *1.5f)) * 0.825f;

			AddChild (menu);
		}

		public override void RemoveNodes ()
		{
			// Throws on every call; the controller never calls it for this layer.
			throw new NotImplementedException ("Nodes of " + this.GetType() + " should never be removed.");
		}

		/// <summary>
		/// The selector receives every press and must not be null, as the handlers call it
		/// unchecked.
		/// </summary>
		public GameMenuSelectionLayer(IGameMenuSelectionPressed selector)
		{
			Selector = selector;
		}

		#region Constants

		private const int PaddingUnit = 10;

		#endregion

		private void OnIntroPressed(object sender)
		{
			Selector.OnSelectionIntroNodePressed ();
		}

		private void OnStagesPressed(object sender)
		{
			Selector.OnSelectionStagesNodePressed ();
		}

		private void OnOptionPressed(object sender)
		{
			Selector.OnSelectionOptionNodePressed ();
		}
	}
}
