/*
 * Shows a remove-ads button in the top-left corner while GameData reports ads as enabled, and
 * calls the supplied callback when the button is pressed. AddNodes builds the menu once and
 * attaches it; RemoveNodes detaches it but keeps it for the next AddNodes.
 */
using Cocos2D;
using System.Collections.Generic;
using System.Linq;

namespace Alien
{
		public class GameMenuRemoveAdsLayer : GameMenuLayer
		{
				private const string FilenameRemoveAdsDefault = "menu_remove_ads_default";
				private const string FilenameRemoveAdsPressed = "menu_remove_ads_pressed";
				private const string FilenameRestorePurchaseDefault = "menu_restore_purchase_default";
				private const string FilenameRestorePurchasePressed = "menu_restore_purchase_pressed";

				private const float PaddingUnit = 5;

				public delegate void OnRemoveAdsNodePressed ();

				public delegate void OnRestorePurchaseNodePressed ();

				private OnRemoveAdsNodePressed RemoveAdsSelector {
						get;
						set;
				}

				private bool NodesAdded {
						get;
						set;
				}

				private CCMenu ButtonsMenu {
						get;
						set;
				}

				private GameData Data {
						get;
						set;
				}

				/// <summary>
				/// Reads the shared GameData instance once; AdEnabled is checked again on every
				/// AddNodes.
				/// </summary>
				public GameMenuRemoveAdsLayer (OnRemoveAdsNodePressed removeAdsSelector)
				{
						Data = GameData.SharedData;
						RemoveAdsSelector = removeAdsSelector;
				}

				/// <summary>
				/// Layout example: a 100x40 button on a 480-high screen puts the menu at (55, 455),
				/// so the button's left and top edges sit 5 from the screen edges.
				/// </summary>
				public override void AddNodes ()
				{
						if (Data.AdEnabled) {
								if (ButtonsMenu == null) {
										List<CCMenuItem> menuItems = new List<CCMenuItem> ();
						
										var removeAdsItem = CreateRemoveAdButton ();
										menuItems.Add (removeAdsItem);
										float width = removeAdsItem.ContentSize.Width;
										float totalHeight = 0;
									foreach (var item in menuItems) {
										totalHeight += item.ContentSize.Height;
									}
										ButtonsMenu = new CCMenu (menuItems.ToArray ());
					ButtonsMenu.PositionX = width / 2 + PaddingUnit;
						ButtonsMenu.PositionY = CCDirector.SharedDirector.WinSize.Height - totalHeight / 2 - PaddingUnit;
								}
					// NodesAdded stops the same menu from being added twice; when ads are off
					// nothing is added.
					if (ButtonsMenu != null && !NodesAdded) {
					this.AddChild (ButtonsMenu);
						NodesAdded = true;
					}
				}
		}

		/// <summary>
		/// Keeps ButtonsMenu, so a later AddNodes reattaches the same menu without rebuilding it.
		/// </summary>
		public override void RemoveNodes ()
		{
			if (ButtonsMenu != null && NodesAdded) {
				ButtonsMenu.RemoveFromParent ();
						NodesAdded = false;
			}
		}

		private CCMenuItemImage CreateRemoveAdButton ()
		{
				return new CCMenuItemImage (MenuScreen.GetImagePath (FilenameRemoveAdsDefault), MenuScreen.GetImagePath (FilenameRemoveAdsPressed), OnRemoveAdsPressed);
		}

		/// <summary>
		/// The callback is optional; pressing with none set does nothing.
		/// </summary>
		private void OnRemoveAdsPressed (object sender)
			{
				if (RemoveAdsSelector != null) {
					RemoveAdsSelector ();
				}
			}
		}
}
