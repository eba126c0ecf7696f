/*
 * A stop marker that, at stage start, registers itself as the stopper of the sensor mover held as
 * its body's object child.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien {
	public class SensorMoverStop: NullObject{
		public SensorMoverStop(GameObjectParameters parameters)
			: base(BodyType.SensorMoverStop, parameters) {

		}


		public override void OnStageStart()
		{
			// set stopper at End object
			((SensorMover)GetBody().GetObjectChild()).SetStopper(this);
		}


	}
}
