// Stand-in for Box2D's b2ChainShape: a line of points; it has bounds but takes part in no collision.
using System;
using System.Numerics;
using Box2D.Common;

namespace Box2D.Collision.Shapes
{
    public class b2ChainShape : b2Shape
    {
        internal Vector2[] Points = new Vector2[0];

        public void CreateChain(b2Vec2[] vertices, int count)
        {
            Points = new Vector2[count];
            for (int i = 0; i < count; i++)
            {
                Points[i] = vertices[i].V;
            }
        }

        internal override b2ShapeType Type { get { return b2ShapeType.e_chain; } }

        internal override void Bounds(Xf xf, out Vector2 lower, out Vector2 upper)
        {
            PointBounds(xf, Points, out lower, out upper);
        }
    }
}
