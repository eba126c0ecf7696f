// Stand-in for Box2D's b2AABB: an axis-aligned box in world coordinates.
using System;
using Box2D.Common;

namespace Box2D.Collision
{
    public struct b2AABB
    {
        public b2Vec2 LowerBound;
        public b2Vec2 UpperBound;

        public float LowerBoundX { get { return LowerBound.x; } }
        public float LowerBoundY { get { return LowerBound.y; } }
        public float UpperBoundX { get { return UpperBound.x; } }
        public float UpperBoundY { get { return UpperBound.y; } }

        // This box becomes the union of the two (either may be this box itself).
        public void Combine(ref b2AABB aabb1, ref b2AABB aabb2)
        {
            var lower = new b2Vec2(Math.Min(aabb1.LowerBound.x, aabb2.LowerBound.x), Math.Min(aabb1.LowerBound.y, aabb2.LowerBound.y));
            var upper = new b2Vec2(Math.Max(aabb1.UpperBound.x, aabb2.UpperBound.x), Math.Max(aabb1.UpperBound.y, aabb2.UpperBound.y));
            LowerBound = lower;
            UpperBound = upper;
        }
    }
}
