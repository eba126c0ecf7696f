/*
 * Declares parameterless void delegates: callbacks for fade completion and for an object that
 * stops moving, and events for an ad opening, closing, loading or leaving the app.
 */
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien {
	// Callbacks
	public delegate void OnFadeOutComplete();
	public delegate void OnFadeInComplete();
	public delegate void OnObjectStopMoving ();

	// Events
	public delegate void AdOpenedEvent ();
	public delegate void AdClosedEvent ();
	public delegate void AdLeftApplicationEvent ();
	public delegate void AdLoadedEvent ();
}
