/*
 * Runs a kinematic moving sprite that counts character contacts on its non-sensor fixtures and
 * flags the touching character while contact lasts. Starting contacts raise the count, set the
 * flag and cancel any pending clear. Ending contacts lower it, and at zero a clear is scheduled
 * half a second later. The body returns to its start on creation and moves when the stage starts.
 */
using Microsoft.Xna.Framework.Graphics;
using Box2D;
using Box2D.Dynamics;
using Cocos2D;

namespace Alien
{
	public class Mover : SpriteObject
	{
		/// <summary>
		/// Open contact count, so two contacts with one ended leaves 1 and keeps the flag set.
		/// </summary>
		private int AlienTouchingMover;
		protected Character TouchingCharacter;

		public Mover (GameObjectParameters parameters) : base (BodyType.Mover, parameters)
		{
		}

		public Mover (BodyType bodytype, GameObjectParameters parameters) : base (bodytype, parameters)
		{
			
		}

		public override void OnAfterCreate ()
		{
			GetBody().MoveBackToStart ();
		}

		public override void OnImpactStart (ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
			if (fixtureInternal.IsSensor == false) {
				if (bodyNode.GameBodyType == BodyType.Character) {
					AlienTouchingMover++;
					//Fetch the character.
					TouchingCharacter = (Character)bodyNode.UserData;
					TouchingCharacter.IsTouchingMover = true;
					// Cancelling lets a return within 0.5 s keep the flag set.
					this.Unschedule (SetToucheringToFalse);
				}
			}
		}

		public void SetToucheringToFalse (float delta)
		{
			TouchingCharacter.IsTouchingMover = false;
		}

		public override void OnImpactEnd (ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
			if (fixtureInternal.IsSensor == false) {
				if (bodyNode.GameBodyType == BodyType.Character) {
					AlienTouchingMover--;
					if (AlienTouchingMover == 0) {
						this.ScheduleOnce (SetToucheringToFalse, 0.5f);
					}
				}
			}
		}

		public override SurfaceFormat GetPixelFormat ()
		{
			return SurfaceFormat.Bgra5551;
		}

		public override b2BodyType Getb2BodyType ()
		{
			return b2BodyType.b2_kinematicBody;
		}

		public override void OnStageStart ()
		{
			GetBody().GetObjectChildBody();
			StartMoving (true);
		}

		public override bool IsSensor (bool isSensor)
		{
			return isSensor;
		}
	}
}
