/*
 * Loading screen that moves on to the game menu scene.
 */
using Cocos2D;

namespace Alien
{
    public class GameLoadingLayer : LoadingLayer
    {
        public override CCScene OnTransitionToNextScene()
        {
            return GameMenuController.GetScene();
        }
    }
}
