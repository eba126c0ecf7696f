/*
 * A sprite object backed by a static Box2D body, which the simulation never moves; the
 * one-argument constructor uses the Wall body type.
 */
using Microsoft.Xna.Framework.Graphics;
using Box2D;
using Box2D.Dynamics;
using Cocos2D;

namespace Alien
{
	public class Wall : SpriteObject
	{
		public Wall (GameObjectParameters parameters) : base (BodyType.Wall, parameters)
		{
		}

		public Wall (BodyType bodytype, GameObjectParameters parameters) : base (bodytype, parameters)
		{
		}

		public override b2BodyType Getb2BodyType ()
		{
			return b2BodyType.b2_staticBody;
		}
	}
}
