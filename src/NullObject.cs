/*
 * An invisible static sensor body that only contacts other bodies in its own collision category,
 * accepts only a ZoomZone parent, and can serve as a zoom target.
 */
using Box2D.Dynamics;
using Cocos2D;

namespace Alien
{
	public class NullObject : NodeObject, IHasBody, IZoomTarget
	{
		public NullObject(GameObjectParameters parameters) : base (BodyType.NullObject, parameters) { }
		public NullObject(BodyType type, GameObjectParameters parameters) : base (type, parameters) { }

		public override CCRect GetWorldBoundingBox () { return WorldBoundingBox; }
		public override b2BodyType Getb2BodyType() { return b2BodyType.b2_staticBody; }
		/// <summary>
		/// Category and mask are the same constant, so a contact needs the other fixture's category
		/// to share those bits.
		/// </summary>
		public override b2Filter GetFilter () {
			return new b2Filter () {
				categoryBits = GameBody.CollisionCategoryNullObject,
				maskBits = GameBody.CollisionCategoryNullObject
			};
		}
		/// <summary>
		/// The argument is ignored, so it is always a sensor.
		/// </summary>
		public override bool IsSensor(bool isSensor) { return true; }
		public override bool IsAllowableParentObject (GameBody parent) { return parent.GameBodyType == BodyType.ZoomZone; }

		/// <summary>
		/// Left empty, so no sprite is created.
		/// </summary>
		protected override void InitSprite (CCPoint pos, float scale, float opacity, bool flipX, float angle, int zOrder) { }

		CCPoint IZoomTarget.ConvertToWindowSpace (CCPoint o) { return ConvertToWindowSpace (o); }
	}
}
