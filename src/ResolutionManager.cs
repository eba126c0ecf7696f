/*
 * Switches the Cocos2D design resolution between a gameplay size and an intro size, applied with
 * the FixedHeight policy.
 */
using Cocos2D;

namespace Alien
{
	public static class ResolutionManager
	{
		public const float DesignResGameplayWidth = 1024f;
		public const float DesignResGameplayHeight = 576f;
		
		/// <summary>
		/// The intro size is exactly half the gameplay size in each dimension, and both are 16:9
		/// (1024x576 and 512x288).
		/// </summary>
		public const float DesignResIntroWidth = 512f;
		public const float DesignResIntroHeight = 288f;

		public static void SetDesignResolution(bool forIntro)
		{
			float width = forIntro ? DesignResIntroWidth : DesignResGameplayWidth;
			float height = forIntro ? DesignResIntroHeight : DesignResGameplayHeight;

			CCDrawManager.SetDesignResolutionSize (width, height, CCResolutionPolicy.FixedHeight);
		}
	}
}
