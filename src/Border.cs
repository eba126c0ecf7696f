/*
 * Static, sensor-only boundary body made of a single edge, with a collision filter of its own.
 */
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics;
using Microsoft.Xna.Framework.Content;

namespace Alien
{
    public class Border : BodyObject
    {

        #region Properties

        public b2Vec2 Location;
        #endregion

        #region Constructors

        public Border(GameObjectParameters parameters)
            : base(BodyType.Border, parameters)
        {
            Location = parameters.Location;
        }
        #endregion


        public override void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
        {
            // Replaces the default shape. CreateChain with a count of 2 uses only the first two
            // vertices, giving one edge, and as a sensor the edge reports contacts with no
            // collision response.
            var chain = new b2ChainShape();
            chain.CreateChain(vertices, 2);
            fixtureDef.shape = chain;
            fixtureDef.isSensor = true;
        }

        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_staticBody;
        }

        public override b2Filter GetFilter()
        {
            // Category and mask share one bit, so a border pairs only with fixtures whose category
            // and mask both include that bit.
            return new b2Filter
                       {
                           categoryBits = 0x8000,
                           maskBits = 0x8000
                       };
        }
    }
}
