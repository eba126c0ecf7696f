/*
 * Builds the ordered sequences of intro screens. Each sequence ends with a
 * ResolutionTransitionLayer wrapping the scene or layer that follows the intro.
 */
using Cocos2D;

namespace Alien
{
    public static class IntroFactory
    {
        /// <summary>
        /// Builds the same two-step sequence as GetLogoToGame: the logo, then the start-game layer.
        /// </summary>
        public static IntroBase[] GetAllToGame()
        {
            return new IntroBase[]
                       {
                           new IntroLogo(),
                           new ResolutionTransitionLayer(false, new StartGameLayer())
                       };
        }

        public static IntroBase[] IntroCalledFromMenu()
        {
            // Every call constructs fresh layers, and GameMenuController.GetScene runs while the
            // array is being built, not when the last step is reached.
            return new IntroBase[]
                       {
                           new IntroAni1(),
                           new IntroAni2(),
                           new IntroAni3(),
                           new IntroAni4(),
                           new IntroAni5(),
                           new IntroAni6(),
                           new IntroAni7(),
                           new ResolutionTransitionLayer(false,
                                                         GameMenuController.GetScene(false, false))
                       };
        }
        /// <summary>
        /// Uses the same seven animation steps as IntroCalledFromMenu, but ends at an in-game
        /// loading layer instead of the menu.
        /// </summary>
        public static IntroBase[] GetStartToGame()
        {
            return new IntroBase[]
                       {
                           new IntroAni1(),
                           new IntroAni2(),
                           new IntroAni3(),
                           new IntroAni4(),
                           new IntroAni5(),
                           new IntroAni6(),
                           new IntroAni7(),
                           new ResolutionTransitionLayer(false,
                                                         new InGameLoadingLayer(1, 1))
                       };
        }

        public static IntroBase[] GetLogoToGame()
        {
            // Each call returns new instances, so the sequence can be built again after one has
            // been used.
            return new IntroBase[]
                       {
                           new IntroLogo(),
                           new ResolutionTransitionLayer(false, new StartGameLayer())
                       };
        }


    }
}
