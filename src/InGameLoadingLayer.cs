/*
 * A loading layer that remembers a level and stage number and, when it transitions, asks GameLayer
 * for the scene of that stage.
 */
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
	public class InGameLoadingLayer : LoadingLayer
	{
		// Properties
		private int Level { get; set; }
		private int Stage { get; set; }

		// Constructors
		public InGameLoadingLayer (int level, int stage)
		{
			Level = level;
			Stage = stage;
		}

		#region Implementations
		public override CCScene OnTransitionToNextScene ()
		{
			return GameLayer.GetScene (this.Level, this.Stage);
		}

		#endregion
	}
}
