// Stand-in for Box2D's b2FixtureDef: what a new fixture starts with.
using Box2D.Collision.Shapes;

namespace Box2D.Dynamics
{
    public class b2FixtureDef
    {
        public b2Shape shape;
        public float density;
        public float friction;
        public float restitution;
        public bool isSensor;
        public b2Filter filter = new b2Filter { categoryBits = 1, maskBits = 0xFFFF };
    }
}
