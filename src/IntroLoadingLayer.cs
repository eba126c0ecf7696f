/*
 * Loading screen that clears the first-stage flag, pushes the menu-called intro onto the shared
 * intro manager, and moves on to a resolution transition built from what the manager pops next.
 */
using Cocos2D;

namespace Alien
{
    public class IntroLoadingLayer : LoadingLayer
    {
        public override CCScene OnTransitionToNextScene()
        {
            IntroManager introManager = IntroManager.Instance;
            StartGameLayer.LoadFirstStage = false;

            introManager.Push(IntroFactory.IntroCalledFromMenu());

            var resolutionTransitionLayer = new ResolutionTransitionLayer(true, introManager.Pop());
            return resolutionTransitionLayer.GetScene();
        }
    }
}
