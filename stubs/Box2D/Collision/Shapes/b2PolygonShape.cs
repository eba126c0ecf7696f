// Stand-in for Box2D's b2PolygonShape: a convex polygon, kept counter-clockwise, with its centroid.
using System;
using System.Numerics;
using Box2D.Common;

namespace Box2D.Collision.Shapes
{
    public class b2PolygonShape : b2Shape
    {
        internal Vector2[] Vertices = new Vector2[0];
        internal Vector2[] Normals = new Vector2[0];
        private float area, polarMoment;
        private Vector2 centroid;

        public b2Vec2 Centroid
        {
            get { return b2Vec2.From(centroid); }
        }

        /// <summary>
        /// Box2D builds the convex hull of the points, capped at eight vertices; this stub keeps
        /// them as given and only reverses a clockwise order.
        /// </summary>
        public void Set(b2Vec2[] vertices, int count)
        {
            Vertices = new Vector2[count];
            for (int i = 0; i < count; i++)
            {
                Vertices[i] = vertices[i].V;
            }
            if (SignedArea(Vertices) < 0)
            {
                Array.Reverse(Vertices);
            }
            Normals = new Vector2[count];
            for (int i = 0; i < count; i++)
            {
                var edge = Vertices[(i + 1) % count] - Vertices[i];
                var n = new Vector2(edge.Y, -edge.X);
                Normals[i] = n.LengthSquared() > 0 ? Vector2.Normalize(n) : Vector2.Zero;
            }
            ComputeArea();
        }

        private static float SignedArea(Vector2[] v)
        {
            float sum = 0;
            for (int i = 0; i < v.Length; i++)
            {
                sum += Xf.Cross(v[i], v[(i + 1) % v.Length]);
            }
            return sum / 2;
        }

        // Shoelace area and centroid, then the polar moment from triangles fanned around the centroid.
        private void ComputeArea()
        {
            int n = Vertices.Length;
            area = SignedArea(Vertices);
            centroid = Vector2.Zero;
            if (n == 0)
            {
                return;
            }
            if (area <= 1e-9f)
            {
                foreach (var v in Vertices)
                {
                    centroid += v / n;
                }
                area = 0;
                return;
            }
            for (int i = 0; i < n; i++)
            {
                var a = Vertices[i];
                var b = Vertices[(i + 1) % n];
                centroid += (a + b) * (Xf.Cross(a, b) / 2) / 3;
            }
            centroid /= area;
            polarMoment = 0;
            for (int i = 0; i < n; i++)
            {
                var a = Vertices[i] - centroid;
                var b = Vertices[(i + 1) % n] - centroid;
                polarMoment += Xf.Cross(a, b) / 2 * (Vector2.Dot(a, a) + Vector2.Dot(a, b) + Vector2.Dot(b, b)) / 6;
            }
        }

        internal override b2ShapeType Type { get { return b2ShapeType.e_polygon; } }

        internal override void Bounds(Xf xf, out Vector2 lower, out Vector2 upper)
        {
            // Box2D widens polygon bounds by the polygon's skin radius on every side; this stub
            // adds none.
            PointBounds(xf, Vertices, out lower, out upper);
        }

        internal override float Area { get { return area; } }

        internal override Vector2 Center { get { return centroid; } }

        internal override float PolarMoment { get { return polarMoment; } }

        internal void World(Xf xf, out Vector2[] points, out Vector2[] normals)
        {
            points = new Vector2[Vertices.Length];
            normals = new Vector2[Vertices.Length];
            for (int i = 0; i < points.Length; i++)
            {
                points[i] = xf.Apply(Vertices[i]);
                normals[i] = xf.Rot(Normals[i]);
            }
        }
    }
}
