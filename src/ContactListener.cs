/*
 * Passes Box2D contact callbacks on to game objects and carries the crystal and fragment
 * collection events. When two fixtures begin or stop touching, each body's UserData is cast to
 * IHasBody, and both objects are told about the other body and both fixtures. Each object then
 * gets its own fixture alone through the internal start or end call. Objects receive this listener
 * as an argument, so they can call OnCrystalCollected or OnFragmentCollected to fire the stored
 * delegates. Handlers are added and removed with compare-and-swap loops instead of locks.
 */
using Box2D.Dynamics;
using Box2D.Dynamics.Contacts;
using Box2D.Collision;

namespace Alien
{
    /// <summary>
    /// A <see cref="b2ContactListener"/> object.
    /// </summary>
    public class ContactListener : b2ContactListener
    {
        public delegate void CrystalCollectedHandler();
        public delegate void FragmentCollectedHandler();

        /// <summary>
        /// Multicast delegate that holds the handlers; it is null while no handler is subscribed.
        /// </summary>
        private FragmentCollectedHandler fragmentHandler;
        private CrystalCollectedHandler crystalHandler;
        
        /// <summary>
        /// Notifies when our alien collects a crystal.
        /// </summary>
        public event CrystalCollectedHandler CrystalCollectedHandlers
        {
            add
            {
		    	// Lock-free add: a new combined list is built from a snapshot, and CompareExchange
		    	// stores it only if the field still equals that snapshot. If another thread
		    	// changed the field first, current receives the newer list and the loop tries
		    	// again. Combining with a null value returns the snapshot unchanged.
		    	CrystalCollectedHandler current = crystalHandler;
		    	CrystalCollectedHandler original;
                do
                {
                    original = current;
                    CrystalCollectedHandler modified = (CrystalCollectedHandler)System.Delegate.Combine(original, value);

			    	current = System.Threading.Interlocked.
			    		CompareExchange<CrystalCollectedHandler>(ref crystalHandler, 
			    		                                         modified, 
			    		                                         original);
                }while (current != original);
            }
            remove
            {
		    	CrystalCollectedHandler current = crystalHandler;
		    	CrystalCollectedHandler original;
                do
                {
                    original = current;
			    	// Delegate.Remove drops the last occurrence of value from the invocation list.
			    	// It returns the list unchanged when value is absent, and null when value was
			    	// the only handler.
			    	CrystalCollectedHandler modified = (CrystalCollectedHandler) System.Delegate.Remove(original, value);

			    	current = System.Threading.Interlocked.
			    		CompareExchange<CrystalCollectedHandler>(ref crystalHandler, 
			    		                                         modified, 
			    		                                         original);
                }
                while (current != original);
            }
        }

        /// <summary>
        /// Notifies when our alien collects a fragment.
        /// </summary>
        public event FragmentCollectedHandler FragmentCollectedHandlers
        {
            add
            {
                // Same compare-and-swap loop as the crystal event, but applied to fragmentHandler.
                FragmentCollectedHandler current = fragmentHandler;
                FragmentCollectedHandler original;
                do
                {
                    original = current;
                    FragmentCollectedHandler modified = (FragmentCollectedHandler)System.Delegate.Combine(original, value);

                	current = System.Threading.Interlocked.
			    		CompareExchange < FragmentCollectedHandler > (ref fragmentHandler, modified, original);
                } while (current != original);
            }
            remove
            {
                FragmentCollectedHandler current = fragmentHandler;
                FragmentCollectedHandler original;
                do
                {
                    original = current;
                    FragmentCollectedHandler modified = (FragmentCollectedHandler)System.Delegate.Remove(original, value);

                    current = System.Threading.Interlocked.
			    		CompareExchange<FragmentCollectedHandler>(ref fragmentHandler, modified, original);
                } while (current != original);
            }
        }

        /// <summary>
        /// Initializes a new instance of <see cref="Alien.ContactListener"/>.
        /// </summary>
		/// <param name="crystalHandler">The crystal handler.</param>
		/// <param name="fragmentHandler">The crystal fragment handler.</param>
        public ContactListener(CrystalCollectedHandler crystalHandler, FragmentCollectedHandler fragmentHandler)
        {
            // Subscribes through the event accessors; a null argument leaves that event empty,
            // because combining null with null yields null.
            CrystalCollectedHandlers += crystalHandler;
            FragmentCollectedHandlers += fragmentHandler;
        }

        /// <summary>
        /// Invokes crystal collected event handlers.
        /// </summary>
        public void OnCrystalCollected()
        {
            // Calls every subscribed handler in the order they were added, and does nothing when
            // none is subscribed.
            if (crystalHandler != null)
            {
                crystalHandler();
            }
        }

        /// <summary>
        /// Invokes fragment collected event handlers.
        /// </summary>
        public void OnFragmentCollected()
        {
            if (fragmentHandler != null)
            {
                fragmentHandler();
            }
        }
        
        /// <summary>
        /// Called when two fixtures start touching.
        /// </summary>
		/// <param name="contact">Details about contact.</param>
        public override void BeginContact(b2Contact contact)
        {
            b2Fixture fixture1 = contact.GetFixtureA();
            b2Fixture fixture2 = contact.GetFixtureB();

            // Every body involved in a contact must carry UserData that implements IHasBody.
            // Otherwise the cast throws, or the later call fails on null.
            IHasBody hasBody1 = (IHasBody) fixture1.Body.UserData;
            IHasBody hasBody2 = (IHasBody) fixture2.Body.UserData;

            // Each side receives the listener, the other body, the other fixture, then its own
            // fixture. For example, with fixture fa on body P and fixture fb on body Q, P gets
            // (this, Q, fb, fa) and Q gets (this, P, fa, fb).
            hasBody1.OnImpactStart(this, hasBody2.GetBody(), fixture2, fixture1);
            hasBody2.OnImpactStart(this, hasBody1.GetBody(), fixture1, fixture2);

            // Runs after both pairwise notifications, so each object already knows its partner
            // when it handles its own fixture.
            hasBody1.OnImpactInternalStart(fixture1);
            hasBody2.OnImpactInternalStart(fixture2);

			base.BeginContact (contact);
        }

        /// <summary>
        /// Called when two fixtures stop touching.
        /// </summary>
		/// <param name="contact">Details about contact.</param>
        public override void EndContact(b2Contact contact)
        {
            b2Fixture fixture1 = contact.GetFixtureA();
            b2Fixture fixture2 = contact.GetFixtureB();

            IHasBody hasBody1 = (IHasBody)fixture1.Body.UserData;
            IHasBody hasBody2 = (IHasBody)fixture2.Body.UserData;

            // Mirrors BeginContact with the end callbacks, using the same argument order.
            hasBody1.OnImpactEnd(this, hasBody2.GetBody(), fixture2, fixture1);
            hasBody2.OnImpactEnd(this, hasBody1.GetBody(), fixture1, fixture2);

            hasBody1.OnImpactInternalEnd(fixture1);
            hasBody2.OnImpactInternalEnd(fixture2);

			base.EndContact (contact);
        }

		/// <summary>
		/// Called right before contact is solved.
		/// </summary>
		/// <param name="contact">Contact.</param>
		/// <param name="oldManifold">Old manifold.</param>
        public override void PreSolve(b2Contact contact, b2Manifold oldManifold)
        {
        }

		/// <summary>
		/// Called right after contact is solved.
		/// </summary>
		/// <param name="contact">Contact.</param>
		/// <param name="impulse">Impulse.</param>
		public override void PostSolve(b2Contact contact, ref b2ContactImpulse impulse)
		{
		}
    }
}
