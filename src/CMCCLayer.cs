/*
 * A layer that hands adding and removing CMCCNodeHolder children to a CMChildManager made in its
 * constructor, and on exit notifies that manager once before dropping it.
 */
namespace Alien {
	using Cocos2D;
	
	public class CMCCLayer : CCLayer, ICacheManagedLayer {
		
		private CMChildManager CMManager;
		
		public CMCCLayer() : base() {
			CMManager = new CMChildManager(this);
		}
		
		public void AddChild(CMCCNodeHolder child, int zOrder) {
			CMManager.AddChild(child, zOrder);
		}
		
		public void RemoveChild(CMCCNodeHolder child, bool cleanup) {
			CMManager.RemoveChild(child, cleanup);
		}
		
		public override void OnExit() {
			base.OnExit();
			
			if (CMManager != null) {
				
				CMManager.OnExit();
				CMManager = null;
			}
		}
	}
}
