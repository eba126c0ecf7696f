/*
 * Holds the most recently added sky and hills layers and adds each as a child at the z order it
 * reports, so hills draw above sky. ChangePosition forwards a target node to whichever layers
 * exist so each can apply its own parallax, and RemoveAllBGLayers detaches them.
 */
using Cocos2D;

namespace Alien
{
    public class BackGroundsCollection : CCNode
    {
        private BackgroundHills HillsLayer;

        private BackgroundSky SkyLayer;

        public void AddSky(string spritename, float scale, int bgCount, bool flipAlternate)
        {
            Logger.Print(this.GetType(), "Adding Sky...");
            SkyLayer = new BackgroundSky(spritename, scale, bgCount, flipAlternate);
            AddChild(SkyLayer, SkyLayer.GetZOrder());
        }

        public void AddHills(string spritename, float scale, int bgCount, bool flipAlternate)
        {
            Logger.Print(this.GetType(), "Adding Hills...");

            HillsLayer = new BackgroundHills(spritename, scale, bgCount, flipAlternate);
            AddChild(HillsLayer, HillsLayer.GetZOrder());
        }

        public void RemoveAllBGLayers()
        {
            // The null checks let removal and movement be called before either layer has been
            // added.
            if (HillsLayer != null)
            {
                HillsLayer.RemoveFromParent();
            }

            if (SkyLayer != null)
            {
                SkyLayer.RemoveFromParent();
            }
        }

        public void ChangePosition(CCNode target)
        {
            if (HillsLayer != null)
            {
                // Each layer copies the target's anchor and then computes its own scaled position.
                HillsLayer.OnMoveScreen(target);
            }

            if (SkyLayer != null)
            {
                SkyLayer.OnMoveScreen(target);
            }
        }
    }
}
