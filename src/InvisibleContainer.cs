/*
 * A wall with its own collision category that plays the rock hit sound whenever something starts
 * touching it.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien
{
	public class InvisibleContainer : Wall
	{
		public override b2Filter GetFilter()
		{
			b2Filter filter = new b2Filter();
			filter.categoryBits = GameBody.CollisionCategoryInvisibleContainer;
			// Mask 136 is 128 plus 8, so only the categories with bits 0x80 and 0x08 can collide
			// with it.
			filter.maskBits = 136;
			return filter;
		}

		public InvisibleContainer (GameObjectParameters param) : base (BodyType.InvisibleContainer, param)
		{

		}

		public override void OnImpactStart (ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
			GameSounds.SharedGameSounds.PlayRockHitSound ();
		}
	}
}
