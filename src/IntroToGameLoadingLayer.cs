/*
 * A loading layer whose next scene is the start-to-game intro inside a resolution transition.
 */
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
	/// <summary>
	/// Game loading layer.
	/// </summary>
	public class IntroToGameLoadingLayer : LoadingLayer
	{
		// Properties

		// Constructors
		
		#region Implementations
		public override CCScene OnTransitionToNextScene ()
		{
			IntroManager intro = IntroManager.Instance;
			// The new intro goes through the IntroManager singleton by Push and Pop before
			// reaching the transition layer.
			intro.Push (IntroFactory.GetStartToGame ());
			ResolutionTransitionLayer transitionLayer = new ResolutionTransitionLayer (true, intro.Pop());
			return transitionLayer.GetScene ();
		}

		#endregion
	}
}
