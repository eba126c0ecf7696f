// Stand-in for Box2D's b2ShapeType: which kind of shape a fixture has.
namespace Box2D.Collision.Shapes
{
    public enum b2ShapeType
    {
        e_circle,
        e_polygon,
        e_chain
    }
}
