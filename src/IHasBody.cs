/*
 * Contract for objects owning a Box2D body: body type, sensor flag, collision filter, fixture
 * shapes from vertices or a radius, creation, removal and contact reactions.
 */
using System.Collections.Generic;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien
{
	public interface IHasBody
	{
		GameBody GetBody();
		b2BodyType Getb2BodyType();
		bool IsSensor(bool isSensor);
		b2Filter GetFilter();

		void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices);
		void SetShape(b2FixtureDef fixtureDef, float radius);
		void RemoveBody();

		void OnAfterCreate();
		void SetBody(GameObjectParameters gameparams, List <b2FixtureDef> fixtureDefs );

		bool IsAllowableParentObject(GameBody parentobject);

		/// <summary>
		/// External impacts get the other body and both fixtures; the Internal variants get only
		/// one fixture.
		/// </summary>
		void OnImpactStart ( ContactListener listener,  GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal);
		void OnImpactEnd ( ContactListener listener,  GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal);
		void OnImpactInternalStart (b2Fixture fixture);
		void OnImpactInternalEnd (b2Fixture fixture);

		BodyType GetBodyType();
	}
}
