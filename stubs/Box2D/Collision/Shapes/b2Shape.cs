// Stand-in for Box2D's b2Shape: the common base of the circle, polygon and chain shapes.
using System.Numerics;
using Box2D.Common;

namespace Box2D.Collision.Shapes
{
    public abstract class b2Shape
    {
        internal abstract b2ShapeType Type { get; }

        internal abstract void Bounds(Xf xf, out Vector2 lower, out Vector2 upper);

        internal virtual float Area { get { return 0; } }

        // Centre of the area, in body coordinates.
        internal virtual Vector2 Center { get { return Vector2.Zero; } }

        // Integral of the squared distance from the centre over the area.
        internal virtual float PolarMoment { get { return 0; } }

        // World bounds of a list of points in body coordinates.
        internal static void PointBounds(Xf xf, Vector2[] points, out Vector2 lower, out Vector2 upper)
        {
            lower = new Vector2(float.MaxValue);
            upper = new Vector2(float.MinValue);
            foreach (var p in points)
            {
                var w = xf.Apply(p);
                lower = Vector2.Min(lower, w);
                upper = Vector2.Max(upper, w);
            }
        }
    }
}
