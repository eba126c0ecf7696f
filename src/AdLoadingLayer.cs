/*
 * Shows a full-screen opaque black layer with a centred light grey "Loading ad..." label, and
 * tells the shared GameSounds to silence background music both when its enter transition finishes
 * and when it exits.
 */
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
	public class AdLoadingLayer : CMCCLayerColor, IBackgoundSound
	{
		/// <summary>
		/// Builds a new scene and layer on every read, so each caller gets its own instance.
		/// </summary>
		public static CCScene Scene
		{
			get 
			{
				CCScene scene = new CCScene ();
				AdLoadingLayer layer = new AdLoadingLayer ();
				scene.AddChild (layer);
				return scene;
			}
		}

		public AdLoadingLayer ()
		{
			this.Color = new CCColor3B (Microsoft.Xna.Framework.Color.Black);
			// 0xff is full opacity, so nothing beneath the layer shows through.
			this.Opacity = 0xff;

			CCLabel label = new CCLabel ("Loading ad...", "MarkerFelt", 22);
			label.Position = CCDirector.SharedDirector.WinSize.Center;
			label.Color = new CCColor3B(Microsoft.Xna.Framework.Color.LightGray);
			AddChild (label);
		}

		public override void OnEnterTransitionDidFinish ()
		{
			base.OnEnterTransitionDidFinish ();
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand (GetMusicCommandOnEnter ());
		}

		public override void OnExit ()
		{
			base.OnExit ();
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand (GetMusicCommandOnExit ());
		}
		#region IBackgoundSound implementation
		public BackGroundMusicCommand GetMusicCommandOnEnter ()
		{
			return BackGroundMusicCommand.Silence;
		}
		public BackGroundMusicCommand GetMusicCommandOnExit ()
		{
			return BackGroundMusicCommand.Silence;
		}
		#endregion
	}
}
