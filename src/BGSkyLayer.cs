/*
 * Declares only an empty parameterless constructor and holds no state.
 */
using Cocos2D;

namespace Alien
{
		public class BGSkyLayer
		{
				public BGSkyLayer ()
				{
				}
		}
}
