/*
 * Tracks the node holders attached to one parent node. AddChild attaches a holder at a z-order and
 * records it, and RemoveChild detaches and forgets it. OnExit drops every reference, leaving the
 * list and parent null, so the manager cannot be used afterwards.
 */
using System;
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
    public class CMChildManager
    {
        #region Properties
        private CCNode Parent;
        private List<CMCCNodeHolder> Nodes = new List<CMCCNodeHolder>();
        #endregion

        #region Methods
        public CMChildManager(CCNode parent)
        {
            this.Parent = parent;
        }

        public void AddChild(CMCCNodeHolder child, int zOrder)
        {
            child.AddToParent(Parent, zOrder);
            Nodes.Add(child);
        }

        public void RemoveChild(CMCCNodeHolder child, Boolean cleanup)
        {
            child.RemoveFromParent(cleanup);
            Nodes.Remove(child);
            child = null;
        }

        public void OnExit()
        {
            for (int i = 0; i < Nodes.Count; i++)
            {
                // Only the slots are cleared. The holders themselves are not detached from the
                // parent node here.
                Nodes[i] = null;
            }
            this.Nodes = null;
            this.Parent = null;
        }
        #endregion
    }
}
