// Stand-in for Box2D's b2ContactImpulse: named only in the PostSolve signature, so it carries nothing.
namespace Box2D.Dynamics
{
    public struct b2ContactImpulse
    {
    }
}
