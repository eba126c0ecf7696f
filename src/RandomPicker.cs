/*
 * Returns a random element of a list or an argument array, using CCRandom to choose an index
 * between 0 and the last position.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public static class RandomPicker
	{
		public static T Pick<T>(List<T> collection)
		{
			if (collection != null && collection.Count > 0)
			{
				int random = CCRandom.GetRandomInt(0, collection.Count - 1);
				return collection[random];
			}

			// Null or empty input yields default(T), such as null for reference types.
			return default(T);
		}
		public static T Pick<T>(params T[] array)
		{
			if (array != null && array.Length > 0)
			{
				int random = CCRandom.GetRandomInt(0, array.Length - 1);
				return array[random];
			}
			
			return default(T);
		}
	}
}
