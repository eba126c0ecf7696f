// Stand-in for Box2D's joints namespace: the game imports it and uses nothing from it (a namespace needs a type to be seen by other assemblies).
namespace Box2D.Dynamics.Joints
{
    internal static class NoJoints
    {
    }
}
