// Part of the Box2D stand-in (no public counterpart): overlap tests between two placed shapes.
using System;
using System.Numerics;
using Box2D.Collision.Shapes;
using Box2D.Common;

namespace Box2D.Collision
{
    internal static class Overlap
    {
        private const float InsideTolerance = 0.02f;

        // True when the shapes overlap. normal points from shape b towards shape a (the way to push a out),
        // depth is how far they overlap along it and point is where they meet. Chains only compare bounds.
        public static bool Test(b2Shape a, Xf xa, b2Shape b, Xf xb, out Vector2 normal, out float depth, out Vector2 point)
        {
            normal = Vector2.Zero;
            depth = 0;
            point = Vector2.Zero;
            // Box2D collides each edge of a chain. This stub compares only bounding boxes, leaving
            // normal, depth and point at zero.
            if (a is b2ChainShape || b is b2ChainShape)
            {
                Vector2 la, ua, lb, ub;
                a.Bounds(xa, out la, out ua);
                b.Bounds(xb, out lb, out ub);
                return Bounds(la, ua, lb, ub);
            }
            var ca = a as b2CircleShape;
            var cb = b as b2CircleShape;
            if (ca != null && cb != null)
            {
                return Circles(xa.P, ca.Radius, xb.P, cb.Radius, out normal, out depth, out point);
            }
            if (ca != null)
            {
                return CirclePolygon(xa.P, ca.Radius, (b2PolygonShape)b, xb, out normal, out depth, out point);
            }
            if (cb != null)
            {
                bool hit = CirclePolygon(xb.P, cb.Radius, (b2PolygonShape)a, xa, out normal, out depth, out point);
                normal = -normal;
                return hit;
            }
            return Polygons((b2PolygonShape)a, xa, (b2PolygonShape)b, xb, out normal, out depth, out point);
        }

        public static bool Bounds(Vector2 lowerA, Vector2 upperA, Vector2 lowerB, Vector2 upperB)
        {
            return lowerA.X <= upperB.X && lowerB.X <= upperA.X && lowerA.Y <= upperB.Y && lowerB.Y <= upperA.Y;
        }

        private static bool Circles(Vector2 pa, float ra, Vector2 pb, float rb, out Vector2 normal, out float depth, out Vector2 point)
        {
            var d = pa - pb;
            float dist = d.Length();
            // Coincident centres get the normal (0, 1) here, whereas Box2D's world manifold keeps
            // (1, 0).
            normal = dist > 1e-6f ? d / dist : Vector2.UnitY;
            depth = ra + rb - dist;
            point = pb + normal * rb;
            return depth > 0;
        }

        // normal points from the polygon towards the circle.
        private static bool CirclePolygon(Vector2 c, float r, b2PolygonShape poly, Xf xf, out Vector2 normal, out float depth, out Vector2 point)
        {
            normal = Vector2.Zero;
            depth = 0;
            point = Vector2.Zero;
            Vector2[] v, n;
            poly.World(xf, out v, out n);
            if (v.Length == 0)
            {
                return false;
            }
            float best = float.MinValue;
            int face = 0;
            for (int i = 0; i < v.Length; i++)
            {
                float s = Vector2.Dot(n[i], c - v[i]);
                if (s > r)
                {
                    return false;
                }
                if (s > best)
                {
                    best = s;
                    face = i;
                }
            }
            if (best <= 0)
            {
                // The centre is inside: leave through the nearest face.
                normal = n[face];
                depth = r - best;
                point = c - normal * r;
                return true;
            }
            float nearest = float.MaxValue;
            for (int i = 0; i < v.Length; i++)
            {
                var a = v[i];
                var e = v[(i + 1) % v.Length] - a;
                float len2 = e.LengthSquared();
                float t = len2 > 0 ? Math.Clamp(Vector2.Dot(c - a, e) / len2, 0, 1) : 0;
                var q = a + e * t;
                float d2 = Vector2.DistanceSquared(c, q);
                if (d2 < nearest)
                {
                    nearest = d2;
                    point = q;
                }
            }
            if (nearest >= r * r)
            {
                return false;
            }
            float dist = (float)Math.Sqrt(nearest);
            normal = dist > 1e-6f ? (c - point) / dist : n[face];
            depth = r - dist;
            return true;
        }

        // Separating axes over the faces of both polygons; the shallower face gives the push-out.
        private static bool Polygons(b2PolygonShape pa, Xf xa, b2PolygonShape pb, Xf xb, out Vector2 normal, out float depth, out Vector2 point)
        {
            normal = Vector2.Zero;
            depth = 0;
            point = Vector2.Zero;
            Vector2[] va, na, vb, nb;
            pa.World(xa, out va, out na);
            pb.World(xb, out vb, out nb);
            if (va.Length == 0 || vb.Length == 0)
            {
                return false;
            }
            int faceA, faceB;
            float sepA = Separation(va, na, vb, out faceA);
            if (sepA > 0)
            {
                return false;
            }
            float sepB = Separation(vb, nb, va, out faceB);
            if (sepB > 0)
            {
                return false;
            }
            if (sepB >= sepA - 0.005f)
            {
                normal = nb[faceB];
                depth = -sepB;
            }
            else
            {
                normal = -na[faceA];
                depth = -sepA;
            }
            // Where they meet: the mean of the corners of either polygon that lie inside the other.
            int count = 0;
            // Box2D clips the incident face into up to two contact points. This stub reports one
            // point, the mean of the contained corners.
            foreach (var p in va)
            {
                if (Inside(vb, nb, p))
                {
                    point += p;
                    count++;
                }
            }
            foreach (var p in vb)
            {
                if (Inside(va, na, p))
                {
                    point += p;
                    count++;
                }
            }
            if (count > 0)
            {
                point /= count;
            }
            else
            {
                float lowest = float.MaxValue;
                foreach (var p in va)
                {
                    float s = Vector2.Dot(p, normal);
                    if (s < lowest)
                    {
                        lowest = s;
                        point = p;
                    }
                }
            }
            // Only a true overlap counts here. Box2D polygons also collide within their small skin
            // radius, before they actually touch.
            return depth > 0;
        }

        // The largest, over the faces of the first polygon, of how far the second lies outside that face.
        private static float Separation(Vector2[] v1, Vector2[] n1, Vector2[] v2, out int face)
        {
            float best = float.MinValue;
            face = 0;
            for (int i = 0; i < v1.Length; i++)
            {
                float least = float.MaxValue;
                foreach (var p in v2)
                {
                    least = Math.Min(least, Vector2.Dot(n1[i], p - v1[i]));
                }
                if (least > best)
                {
                    best = least;
                    face = i;
                }
            }
            return best;
        }

        private static bool Inside(Vector2[] v, Vector2[] n, Vector2 p)
        {
            for (int i = 0; i < v.Length; i++)
            {
                if (Vector2.Dot(n[i], p - v[i]) > InsideTolerance)
                {
                    return false;
                }
            }
            return true;
        }
    }
}
