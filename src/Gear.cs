/*
 * A wall that spins: it is built as a kinematic body and, at stage start, takes its PowerX value
 * as its angular velocity.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien {
	public class Gear: Wall {
		public Gear(GameObjectParameters parameters)
			: base(BodyType.Wall, parameters) {

		}
		public override b2BodyType Getb2BodyType() {
			return b2BodyType.b2_kinematicBody;
		}


		public override void OnStageStart()
		{
			base.OnStageStart ();
			GetBody().AngularVelocity = GetBody ().PowerX;
		}
	}
}
