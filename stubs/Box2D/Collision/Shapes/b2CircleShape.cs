// Stand-in for Box2D's b2CircleShape: a circle centred on its body's origin.
using System;
using System.Numerics;
using Box2D.Common;

namespace Box2D.Collision.Shapes
{
    public class b2CircleShape : b2Shape
    {
        public float Radius { get; set; }

        internal override b2ShapeType Type { get { return b2ShapeType.e_circle; } }

        /// <summary>
        /// Box2D also shifts this box by the circle's local position, which this stub lacks.
        /// </summary>
        internal override void Bounds(Xf xf, out Vector2 lower, out Vector2 upper)
        {
            var r = new Vector2(Radius, Radius);
            lower = xf.P - r;
            upper = xf.P + r;
        }

        internal override float Area { get { return (float)Math.PI * Radius * Radius; } }

        internal override float PolarMoment { get { return Area * Radius * Radius / 2; } }
    }
}
