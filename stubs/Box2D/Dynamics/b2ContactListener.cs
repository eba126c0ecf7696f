// Stand-in for Box2D's b2ContactListener: the world tells it when two fixtures begin and end touching.
using Box2D.Collision;
using Box2D.Dynamics.Contacts;

namespace Box2D.Dynamics
{
    public abstract class b2ContactListener
    {
        public virtual void BeginContact(b2Contact contact)
        {
        }

        public virtual void EndContact(b2Contact contact)
        {
        }

        public abstract void PreSolve(b2Contact contact, b2Manifold oldManifold);

        public abstract void PostSolve(b2Contact contact, ref b2ContactImpulse impulse);
    }
}
