// Stand-in for Box2D's b2Contact: two fixtures that touch now.
namespace Box2D.Dynamics.Contacts
{
    public class b2Contact
    {
        internal readonly long Key;
        internal bool Alive = true;
        internal bool Begun;

        internal b2Contact(b2Fixture a, b2Fixture b, long key)
        {
            FixtureA = a;
            FixtureB = b;
            Key = key;
        }

        public b2Fixture FixtureA { get; private set; }

        public b2Fixture FixtureB { get; private set; }

        public b2Fixture GetFixtureA()
        {
            return FixtureA;
        }

        public b2Fixture GetFixtureB()
        {
            return FixtureB;
        }

        /// <summary>
        /// This stays true until the contact ends; Box2D also keeps contacts that do not touch, for
        /// fixtures that are only near each other.
        /// </summary>
        public bool IsTouching()
        {
            return Alive;
        }
    }
}
