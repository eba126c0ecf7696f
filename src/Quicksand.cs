using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien
{
	/// <summary>
	/// Sand that freezes the character, sinks him toward its centre, then returns him to the start.
	/// </summary>
	public class Quicksand : AnimatedSensorObject{
		private const string Folder = AssetFolder.Desert;
		private const int MaxFrames = 3;
		private const float AnimationInterval = 0.1f; // seconds
		private const float SinkSpeed = 2.5f; // meters per second

		// character
		private Character TouchingCharacter;
		/// <summary>
		/// Set while a sink is in progress, so further contacts are ignored until the character is
		/// moved back.
		/// </summary>
		private bool IsSinking = false;

		public Quicksand(GameObjectParameters param) : base (BodyType.Twister, param, Folder, AnimationInterval, MaxFrames) {}

		public override SurfaceFormat GetPixelFormat ()
		{
			return SurfaceFormat.Bgra5551;
		}

		#region Collision

		public override void OnImpactStart (ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
		{
			// Only the character triggers the sink, and only once per cycle.
			if (pObject.GameBodyType == BodyType.Character && !IsSinking) {
				// record character
				TouchingCharacter = (Character) pObject.UserData;

				// stop character in his tracks
				TouchingCharacter.GetBody ().StopAllMotion ();

				// transforms into kinematic body
				TouchingCharacter.MakeKinematic ();

				// update character object, i.e., animation, that
				ScheduleOnce (StartSinking, 0.2f);
				// After 0.2 seconds of standing still, the sinking starts.
				TouchingCharacter.StopAllAnimation();
			}
		}

		/// <summary>
		/// Moves the character at SinkSpeed toward the sand's initial location, along the line that
		/// joins them.
		/// </summary>
		public void StartSinking (float delta)
		{
			IsSinking = true;

			// switch to falling animation
			TouchingCharacter.StartFlyAnimation();

			// adjust power
			float xDistance = GetBody().InitialLocation.x - TouchingCharacter.GetBody().Position.x;
			float yDistance = GetBody().InitialLocation.y - TouchingCharacter.GetBody().Position.y;
			float distance = (float)System.Math.Sqrt(xDistance * xDistance + yDistance * yDistance);
			// The speed is split along that line. For example, a character at (4,4) with the sand
			// at (1,0) gives vx -1.5 and vy -2.
			float xVelocity = SinkSpeed * xDistance / distance;
			float yVelocity = SinkSpeed * yDistance / distance;
			TouchingCharacter.GetBody ().LinearVelocity = new b2Vec2 (xVelocity, yVelocity);

			// play character crying
			GameSounds.SharedGameSounds.PlayAlienCry ();

			// move character back
			ScheduleOnce (MoveCharacterBackToStart, 3);
		}

		/// <summary>
		/// Runs 3 seconds after sinking starts and clears the flag so the sand can trigger again.
		/// </summary>
		public void MoveCharacterBackToStart(float delta)
		{
			IsSinking = false;
			TouchingCharacter.SetToDefaultFrame ();
			MoveCharacterBackToStart (TouchingCharacter);
		}

		#endregion
	}
}
