// Stand-in for Box2D's b2BodyDef: what a new body starts with.
using Box2D.Common;

namespace Box2D.Dynamics
{
    public class b2BodyDef
    {
        public b2Vec2 position;
        public float angle;
        public b2BodyType type;
        public float gravityScale = 1;
        public bool bullet;
    }
}
