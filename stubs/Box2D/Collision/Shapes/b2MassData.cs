// Stand-in for Box2D's b2MassData: the mass of a body.
namespace Box2D.Collision.Shapes
{
    public struct b2MassData
    {
        public float mass;
    }
}
