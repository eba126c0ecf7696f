/*
 * Builds the stage picker: ten ComplexMenuItem buttons in two centered rows of five near the top
 * of the screen. Items and row menus are created on the first AddNodes and reused. Each later
 * AddNodes reattaches the rows if they are detached and writes the controller's current
 * LevelSelected into every item. A press forwards the item's Level and Stage to the delegate
 * supplied by the controller.
 */
using System.Collections.Generic;

using Cocos2D;

namespace Alien
{
	public sealed class GameMenuStagesLayer : GameMenuLayer
	{
		public delegate void OnStageNodePressed(int level, int stage);

		private const int StagesTotalNumber = 10;
		private const int StagesRowNumber = 2;
		/// <summary>
		/// 10 / 2 gives five items per row.
		/// </summary>
		private const int StagesPerRow = StagesTotalNumber / StagesRowNumber;
		private const int PaddingUnit = 15;

		private bool NodesAdded { get; set; }
		private GameMenuController Controller { get; set; }
		private OnStageNodePressed Selector { get; set; }
		private readonly List<CCMenu> stageMenus;
		private readonly List <CCMenuItem> stageNodes;

		public GameMenuStagesLayer(GameMenuController controller, OnStageNodePressed selector) : base()
		{
			Controller = controller;
			Selector = selector;
			stageMenus = new List<CCMenu> ();
			stageNodes= new List<CCMenuItem> ();
		}

		public override void AddNodes ()
		{
			if (stageMenus.Count == 0) 
			{
				for (int i = 0; i < StagesTotalNumber; i++) 
				{
					// Stages are numbered 1 to 10. The level given here is overwritten by
					// UpdateStageNodesLevel on each AddNodes.
					var stage = new ComplexMenuItem (Controller.LevelSelected, i + 1, 
						sender => 
						{
							var item = sender as ComplexMenuItem;

							if (item != null)
								Selector (item.Level, item.Stage);
						} );

					stageNodes.Add (stage);
				}

				var winSize = CCDirector.SharedDirector.WinSize;
				// The first row's Y is the window height minus one item height minus 7.5; each
				// following row drops by height plus 15. With a 480 window and 60-unit items, the
				// rows sit at 412.5 and 337.5, holding items 0–4 and 5–9.
				var stageNodeHeight = stageNodes [0].ContentSize.Height;
				var offsetX = winSize.Width / 2;
				var offsetY = winSize.Height - stageNodeHeight - PaddingUnit / 2f;

				var itemIndex = 0;
				for (int i = 0; i < StagesRowNumber; i++) 
				{
					var nodeSingleRow = new CCMenu (stageNodes.GetRange (itemIndex, StagesPerRow).ToArray ());
					nodeSingleRow.PositionX = offsetX;
					nodeSingleRow.PositionY = offsetY;
					nodeSingleRow.AlignItemsHorizontallyWithPadding(PaddingUnit);
					stageMenus.Add (nodeSingleRow);
					offsetY -= stageNodeHeight + PaddingUnit;
					itemIndex += StagesPerRow;
				}
			}

			if (!NodesAdded) 
			{
				foreach (var item in stageMenus)
					AddChild (item);

				NodesAdded = true;
			}

			UpdateStageNodes ();
		}

		public override void RemoveNodes ()
		{
			if (NodesAdded) 
			{
				foreach (var item in stageMenus)
					item.RemoveFromParent ();

				NodesAdded = false;
			}
		}

		private void UpdateStageNodes()
		{
			UpdateStageNodesLevel ();
		}

		/// <summary>
		/// Rewriting Level on each AddNodes lets the same ten items serve whichever level the
		/// controller selected last.
		/// </summary>
		private void UpdateStageNodesLevel()
		{
			foreach (var item in stageNodes) {
				
				var complex = item as ComplexMenuItem;
				if (complex != null) {
					complex.Level = Controller.LevelSelected;
				}
			}
		}
	}
}
