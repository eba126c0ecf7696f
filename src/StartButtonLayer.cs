/*
 * A dimmed full-screen overlay whose single invisible menu item spans the window, so any tap runs
 * the registered handlers and then removes the layer.
 */
namespace Alien {
	using Cocos2D;
	
	public class StartButtonLayer : ScreenOverlays {
		
		public delegate void OnStartButtonPressedHandler();
		private event OnStartButtonPressedHandler onStartButtonPressedHandlers;

		public StartButtonLayer(OnStartButtonPressedHandler handler) {
			onStartButtonPressedHandlers += handler;
			
			ChangeBackgroundColor();
			AddStartButtonMenu();
		}
		
		private void ChangeBackgroundColor() {
			Color = new CCColor3B(Microsoft.Xna.Framework.Color.Black);
			// Opacity 100 out of 255 darkens the screen behind the black tint without hiding it.
			Opacity = 100;
		}
		
		private void AddStartButtonMenu() {
			var item = new CCMenuItem(OnStartButtonPressed);
			var winSize = CCDirector.SharedDirector.WinSize;
			item.ContentSize = new CCSize(winSize.Width, winSize.Height);
			
			var menu = new CCMenu(item);
			AddChild(menu);
		}
		
		private void OnStartButtonPressed(object sender) {
			if (onStartButtonPressedHandlers != null) {
				onStartButtonPressedHandlers();
			}
			
			RemoveFromParent();
		}
	}
}
