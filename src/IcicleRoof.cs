/*
 * Defines a wall body whose collision filter puts it in the icicle-roof category and lets it
 * collide only with the character category.
 */
using Cocos2D;
using Box2D.Dynamics;

namespace Alien
{
	public class IcicleRoof : Wall
	{
		public override b2Filter GetFilter ()
		{
			return new b2Filter () 
			{ 
				categoryBits = GameBody.CollisionCategoryIcicleRoof, 
				maskBits = GameBody.CollisionCategoryCharacter
			};
		}

		public IcicleRoof (GameObjectParameters param) 
		: base(BodyType.IcicleRoof, param)
		{
			
		}
	}
}
