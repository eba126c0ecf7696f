/*
 * IsRelease always returns true, since releaseMode is fixed in its getter.
 */
namespace Alien
{
	public static class ModeHelper
	{
		public static bool IsRelease
		{
			get
			{
				bool releaseMode = true; // RELEASE 
				bool currentMode =  releaseMode;
				return currentMode;
			}
		}
	}

}
