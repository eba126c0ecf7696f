// Stand-in for Box2D's b2Filter: a fixture's collision category and the categories it accepts.
namespace Box2D.Dynamics
{
    public struct b2Filter
    {
        public ushort categoryBits;
        public ushort maskBits;
    }
}
