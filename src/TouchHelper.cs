using System;
using Cocos2D;

namespace Alien
{
    /// <summary>
    /// Reads touches in design coordinates and tells a swipe from a tap.
    /// </summary>
    public static class TouchHelper
    {
        /// <summary>
        /// A sixteenth of the gameplay design width (64 points); shorter moves count as taps.
        /// </summary>
        public const float SwipeThresholdX = ResolutionManager.DesignResGameplayWidth / 16;

        public static CCPoint ResolveTouch(CCTouch touch)
        {
            return touch.Location;
        }

        public static bool IsSwipe(float startX, float endX)
        {
            return Math.Abs(endX - startX) > SwipeThresholdX;
        }
    }
}
