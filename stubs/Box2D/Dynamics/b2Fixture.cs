// Stand-in for Box2D's b2Fixture: a shape attached to a body, with its material, filter and sensor flag.
using System.Numerics;
using Box2D.Collision;
using Box2D.Collision.Shapes;
using Box2D.Common;

namespace Box2D.Dynamics
{
    public class b2Fixture
    {
        internal readonly int Id;
        internal readonly float Density, Friction, Restitution;
        internal readonly b2Filter Filter;
        internal b2Fixture next;

        internal b2Fixture(b2Body body, b2FixtureDef def, int id)
        {
            Body = body;
            Shape = def.shape;
            Density = def.density;
            Friction = def.friction;
            Restitution = def.restitution;
            Filter = def.filter;
            IsSensor = def.isSensor;
            Id = id;
        }

        public b2Body Body { get; private set; }

        public b2Shape Shape { get; private set; }

        public b2ShapeType ShapeType
        {
            get { return Shape.Type; }
        }

        public bool IsSensor { get; set; }

        public b2Fixture Next
        {
            get { return next; }
        }

        /// <summary>
        /// childIndex is ignored and the box covers the whole shape, whereas Box2D gives each edge
        /// of a chain its own child box.
        /// </summary>
        public b2AABB GetAABB(int childIndex)
        {
            Vector2 lower, upper;
            Bounds(out lower, out upper);
            return new b2AABB { LowerBound = b2Vec2.From(lower), UpperBound = b2Vec2.From(upper) };
        }

        internal void Bounds(out Vector2 lower, out Vector2 upper)
        {
            Shape.Bounds(Body.Transform, out lower, out upper);
        }

        // Both fixtures must accept the other's category.
        internal bool Accepts(b2Fixture other)
        {
            return (Filter.categoryBits & other.Filter.maskBits) != 0 && (other.Filter.categoryBits & Filter.maskBits) != 0;
        }
    }
}
