/*
 * Color layer that sends holder-based child adds and removals through a CMChildManager and shuts
 * that manager down once when the layer exits.
 */
using Cocos2D;

namespace Alien
{
	public class CMCCLayerColor : CCLayerColor, ICacheManagedLayer
	{
		private CMChildManager CMManager;

		public CMCCLayerColor()
		{
			CMManager = new CMChildManager(this);
		}

		public void AddChild(CMCCNodeHolder child, int zOrder = 0)
		{
			CMManager.AddChild(child, zOrder);
		}

		public void RemoveChild(CMCCNodeHolder child, bool cleanup)
		{
			CMManager.RemoveChild(child, cleanup);
		}

		public override void OnExit()
		{
			base.OnExit();
			if (CMManager != null)
			{
				CMManager.OnExit();
				// Nulling the manager makes a second OnExit skip the shutdown.
				CMManager = null;
			}
		}
	}
}
