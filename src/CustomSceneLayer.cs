/*
 * Base layer whose defaults report no custom scene, for subclasses to override.
 */
using Cocos2D;

namespace Alien
{
	public abstract class CustomSceneLayer : CMCCLayerColor
	{
		public virtual CCScene CustomScene
		{
			get { return null; }
		}

		public virtual bool HasCustomScene
		{
			get { return false; }
		}
	}
}
