// Part of the Box2D stand-in (no public counterpart): a body's place and turn, and small vector helpers.
using System;
using System.Numerics;

namespace Box2D.Common
{
    internal struct Xf
    {
        public Vector2 P;
        public float C, S;

        public Xf(Vector2 p, float angle)
        {
            P = p;
            C = (float)Math.Cos(angle);
            S = (float)Math.Sin(angle);
        }

        public Vector2 Rot(Vector2 v)
        {
            return new Vector2(C * v.X - S * v.Y, S * v.X + C * v.Y);
        }

        public Vector2 Apply(Vector2 v)
        {
            return Rot(v) + P;
        }

        public static float Cross(Vector2 a, Vector2 b)
        {
            return a.X * b.Y - a.Y * b.X;
        }

        // The velocity of a point at r on a body turning at w.
        public static Vector2 Cross(float w, Vector2 r)
        {
            return new Vector2(-w * r.Y, w * r.X);
        }
    }
}
