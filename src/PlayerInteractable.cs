/*
 * Contract for objects with a boolean Activate call and a body kind.
 */
using Box2D.Dynamics;

namespace Alien
{
	public interface PlayerInteractable{
		bool Activate();
		BodyType GetBodyType ();
	}
}
