// Stand-in for Box2D's b2BodyType: static bodies stay put, kinematic ones move by their velocity, dynamic ones are moved by the world.
namespace Box2D.Dynamics
{
    public enum b2BodyType
    {
        b2_staticBody,
        b2_kinematicBody,
        b2_dynamicBody
    }
}
