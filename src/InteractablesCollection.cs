/*
 * Holds the objects a player can activate and triggers them all together.
 */
using Box2D.Dynamics;
using System.Collections.Generic;

namespace Alien
{
    public class InteractablesCollection
    {
        private readonly List<PlayerInteractable> Interactables;

        public InteractablesCollection()
        {
            Interactables = new List<PlayerInteractable>();
        }

        public void AddInteractable(PlayerInteractable pItem)
        {
            Interactables.Add(pItem);
        }

        public void ClearInteractables()
        {
            Interactables.Clear();
        }

        public void Activate()
        {
            // Activates every item in insertion order and ignores each result. An item added twice
            // is activated twice, and an empty list does nothing.
            foreach (var item in Interactables)
            {
                item.Activate();
            }
        }
    }
}
