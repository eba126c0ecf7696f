/*
 * An escalator sensor mover that slopes its motion toward its stop and carries a touching
 * character by copying the platform's velocities onto it.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien {
	public class Escalator: SensorMover{
		public Escalator(GameObjectParameters parameters)
			: base(BodyType.Escalator, parameters)
		{

		}


		/// <summary>
		/// PowerY follows the slope between the two initial locations: PowerX 2 with dx 4 and dy 2
		/// gives PowerY 1.
		/// </summary>
		public override void SetStopper(SensorMoverStop stopper)
		{
			// set objects stopper
			base.SetStopper (stopper);

			// adjust power
			GetBody().PowerY = GetBody().PowerX * ((GetBody().InitialLocation.y - Stopper.GetBody().InitialLocation.y)/(GetBody().InitialLocation.x - Stopper.GetBody().InitialLocation.x));
		}


		public override void WhenCharacterMovingOnPlatform( )
		{
			// match alien velocity to platform
			MatchPlatformVelocity();
		}


		public void MatchPlatformVelocity()
		{
			TouchingCharacter.GetBody().LinearVelocity = GetBody().LinearVelocity;
			TouchingCharacter.GetBody().AngularVelocity = GetBody().AngularVelocity;
		}
	}
}
