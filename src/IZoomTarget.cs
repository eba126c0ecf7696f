using Cocos2D;


namespace Alien
{
	/// <summary>
	/// I zoom target.
	/// </summary>
	public interface IZoomTarget
	{
		// get object's bounding box on the screen
		CCPoint ConvertToWindowSpace(CCPoint location);	// does work for sprites on the hud
		/// <summary>
		/// World bounding box, which does not apply to HUD sprites.
		/// </summary>
		CCRect GetWorldBoundingBox();					// does not work for hud sprites
	}
}
