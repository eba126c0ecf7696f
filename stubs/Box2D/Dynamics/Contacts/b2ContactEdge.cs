// Stand-in for Box2D's b2ContactEdge: one link in a body's list of contacts.
namespace Box2D.Dynamics.Contacts
{
    public class b2ContactEdge
    {
        internal b2ContactEdge()
        {
        }

        public b2Contact Contact { get; internal set; }

        public b2ContactEdge Next { get; internal set; }
    }
}
