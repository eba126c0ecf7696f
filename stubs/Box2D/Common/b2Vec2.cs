// Stand-in for Box2D's b2Vec2: a plain two-float value type.
using System.Globalization;
using System.Numerics;

namespace Box2D.Common
{
    /// <summary>
    /// Unlike Box2D's b2Vec2, this has no arithmetic operators, Length or Normalize.
    /// </summary>
    public struct b2Vec2
    {
        public float x;
        public float y;

        public b2Vec2(float x, float y)
        {
            this.x = x;
            this.y = y;
        }

        public static b2Vec2 Zero
        {
            get { return new b2Vec2(0, 0); }
        }

        public void Set(float x, float y)
        {
            this.x = x;
            this.y = y;
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "({0}, {1})", x, y);
        }

        internal Vector2 V
        {
            get { return new Vector2(x, y); }
        }

        internal static b2Vec2 From(Vector2 v)
        {
            return new b2Vec2(v.X, v.Y);
        }
    }
}
