// Stand-in for Box2D's b2Manifold: named only in the PreSolve signature, so it carries nothing.
namespace Box2D.Collision
{
    public class b2Manifold
    {
    }
}
