/*
 * A low-priority cached layer that shows a skip button at the lower right; pressing it clears the
 * intro and moves to a loading screen through a resolution transition.
 */
namespace Alien {
	using System.Collections.Generic;
	
	using Cocos2D;
	
	public class SkipButtonLayer : CacheManagedCCLayer {
		
		// Filenames.
		private const string FilenameSkipButtonDefault = "intro_skip_button_default";
		private const string FilenameSkipButtonPressed = "intro_skip_button_pressed";
		
		
		public override List<string> OnLoadSprites(List<string> spriteNames) {
			spriteNames.Add(IntroBase.GetImagePath(FilenameSkipButtonDefault));
			spriteNames.Add(IntroBase.GetImagePath(FilenameSkipButtonPressed));
			
			return spriteNames;
		}
		
		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames) {
			return spriteFrameNames;
		}
		
		/// <summary>
		/// Assets are cached first, then the menu is centered half a button width in from the right
		/// edge and one button height above the bottom.
		/// </summary>
		public SkipButtonLayer() {
			LoadAssetsIntoCache();
			
			var skipButton = new CCMenuItemImage(IntroBase.GetImagePath(FilenameSkipButtonDefault), IntroBase.GetImagePath(FilenameSkipButtonPressed), SkipAll);
			var menu = new CCMenu(skipButton);
			menu.PositionX = CCDirector.SharedDirector.WinSize.Width - skipButton.ContentSize.Width / 2;
			menu.PositionY = skipButton.ContentSize.Height;
			AddChild(menu);
		}
		
		private void SkipAll(object sender) {
			var intro = IntroManager.Instance;
			intro.Clear();
			
			LoadingLayer gameLoadingLayer;
			// The first-stage flag is consumed here, so only one skip loads stage 1 of level 1
			// directly; later skips get the normal game loading layer.
			if (StartGameLayer.LoadFirstStage) {
				StartGameLayer.LoadFirstStage = false;
				gameLoadingLayer = new InGameLoadingLayer(1, 1);
			} else {
				gameLoadingLayer = new GameLoadingLayer();
			}
			var transition = new ResolutionTransitionLayer(false, gameLoadingLayer);
			var transitionScene = transition.GetScene();
			
			// The scene swap is deferred by a zero-delay schedule rather than run inside the
			// button callback, and the frame interval is set to 1/48 s, which is 48 frames per
			// second.
			ScheduleOnce((dt) => {
				var director = CCDirector.SharedDirector;
				director.AnimationInterval = 1 / 48.0;
				director.ReplaceScene(transitionScene);
			}, 0.0f);
		}
		
		#region Layer RAM Management
		
		public override RAMPriority GetLayerRAMPriority() {
			return RAMPriority.Low;
		}
		
		/// <summary>
		/// <returns>True if the layer will change its ram priority automatically,
		/// depending on if it has been reloaded or not. The preference here will
		/// be overridden by the LayerPreferences on the CacheManager.</returns>
		/// </summary>
		public override bool GetCanChangeRAMPriority() {
			return false;
		}
		#endregion
	}
}
