/*
 * Defines character number 1: a solid circle of radius 1 with a sensor circle of radius 1.3 and
 * the inherited base sensor, plus a jump special move. The move runs in phases across successive
 * idle ticks. The first call plays a wind-up animation and starts a 0.47 s timer. Later calls spin
 * the body until the timer sets ReadyForSpecial. The final call zeroes rotation, plays the end
 * animation and applies the jump impulse, which resets both flags for the next move.
 */
using System.Collections.Generic;
using Alien; 
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Cocos2D;

namespace Alien
{  
	public class Character1 : Character  
	{  
		private const float SpriteScale = 0.5F;  

		//raduis
		private const float CharRadius = 1F;
		private const float CharSensorRadius = 1.3F;  


		//char position
		private const float CharSpritePosX = -0.0760965f;
		private const float CharSpritePosY = 0.1558660f;  


		//frame intervals
		private const float AbilityAnimationInterval = 1f / 15;


		protected const int AnglePercentLeeWay = 40;  


		//abilities
		protected const int AbilityFramesToAnimateStart = 6;
		protected const int AbilityFramesToAnimateEnd = 4;
		protected const string AbilityAlienSuffixStart = "_ability_start";
		protected const string AbilityAlienSuffixEnd = "_ability_end";


		//for character abilities
		private bool ReadyForSpecial = false;
		private bool RunSpecialStarted = false;


		public override float GetCharSensorRadius()
		{
			return CharSensorRadius;
		}         

		/// <summary>
		/// No running-flag guard here. SpecialOnTick calls this only once per move, because
		/// RunSpecialStarted is set first.
		/// </summary>
		private void StartAbilityStartAnimation()
		{
			InAnimation = true;
			Schedule(AlienStartAbility, AbilityAnimationInterval);            
		}

		private void AlienStartAbility(float dt)
		{
			var animating = AnimateFrame(AbilityAlienSuffixStart, AbilityFramesToAnimateStart);

			if (!animating)
			{
				StopAbilityStartAnimation();
			}
		}

		public void StopAbilityStartAnimation()
		{
			Unschedule(AlienStartAbility);  
			InAnimation = false;  
		}      

		private void StartAbilityEndAnimation()  
		{  
			InAnimation = true;  
			Schedule(AlienAbilityEnd, AbilityAnimationInterval);  
		}      

		protected void AlienAbilityEnd(float delta)  
		{  
			var animating = AnimateFrame(AbilityAlienSuffixEnd, AbilityFramesToAnimateEnd);  
			if (!animating)  
			{  
				StopAbilityEndAnimation();  
			}  
		}  

		public void StopAbilityEndAnimation()  
		{  
			Unschedule(AlienAbilityEnd);      
			InAnimation = false;  
		}  

		//</animation stuff>


		//Character1 Special  

		protected override void SpecialOnTick()  
		{  
			//check when ready to run special  
			//ready when in contact and animation complete  
			if (ReadyForSpecial && RunSpecialStarted)  
			{  
				// Clearing the flag returns the following OnTick calls to the normal form logic.
				InitSpecialMove = false;  

				GetBody().AngularVelocity = 0;  

				GetBody().SetTransform(GetBody().Position, 0);  

				//start the end animation  
				StartAbilityEndAnimation();  


				//jump!  
				RunSpecialMove();  
				GameSounds.SharedGameSounds.PlayAlienJump();
			}

			//start special sequence  
			else if (!RunSpecialStarted)  
			{  
				// The wind-up takes 6 frames plus one ending step at 1/15 s, about 0.47 s, which
				// matches the timer below.
				RunSpecialStarted = true;  
				StartAbilityStartAnimation();  

				//callback to allow jump after wind up animation completes  
				GameLayer.Instance.ScheduleOnce(SetReadyForSpecialTrue, 0.47f);  
				// On the ground, the first spin of -10 is given in the move direction; in the air,
				// no spin is applied yet.
				if (CharacterBaseInContact)  
				{  
					GetBody().ChangeAngularVelocity(-10.0f, MoveDirection);  
				}  
			}  

			//continually change angular velocity until ready for jump
			else  
			{  
				// The ground and air speeds differ in sign and size: -10 while the base sensor
				// touches, 15 otherwise.
				var angularVelocity = CharacterBaseInContact ? -10.0f : 15.0f;
				GetBody().ChangeAngularVelocity(angularVelocity, MoveDirection);  
			}  
		}  

		public void SetReadyForSpecialTrue(float delta)  
		{  
			ReadyForSpecial = true;  
		}  

		public override int GetCharacterNumber()
		{
			return 1;
		}

		//used for Character LinearImpulse impulse when alien pushes a mover   
		public override void RunSpecialMove()  
		{  
			base.RunSpecialMove();  

			// Both impulse components are 45 units. For example, Right gives (45, 45) and Left
			// gives (-45, 45), while any other direction leaves x at 0 and gives (0, 45).
			const float forwardOffset = 45;  
			float xOffset = 0;  
			switch (MoveDirection)  
			{  
			case SpecialMoveDirection.Right:  
				xOffset = forwardOffset;  
				break;  
			case SpecialMoveDirection.Left:  
				xOffset = -forwardOffset;  
				break;  
			}  
			var force = new b2Vec2(xOffset, forwardOffset);  
			GetBody().ApplyLinearImpulse(force, GetBody().WorldCenter);  
			ReadyForSpecial = false;  
			RunSpecialStarted = false;
		}      

		public override void CreateCharacter(GameObjectParameters objectparams)  
		{  
			var fixtureDefs = new List<b2FixtureDef> ();  
			fixtureDefs.Add (SetupCharacterFixture ());  
			fixtureDefs.Add (SetupCharacterSensorFixture ());   
			fixtureDefs.Add(SetupCharacterBaseSensor());
			SetBody(objectparams, fixtureDefs, true);
			// The sprite offset is given in physics units and converted to points with PtmRatio.
			AddSprite(AlienFileName, SpriteScale, 200, 1, new CCPoint(CharSpritePosX * Constants.PtmRatio, CharSpritePosY * Constants.PtmRatio), 0, false); 
		}  

		private b2FixtureDef SetupCharacterFixture()  
		{  
			var fixtureDef = new b2FixtureDef ();  
			SetShape (fixtureDef, CharRadius);  
			fixtureDef.density = 2f;  
			fixtureDef.friction = 0.5f;  
			fixtureDef.restitution = 0.1f;  
			fixtureDef.isSensor = false;  
			fixtureDef.filter = GetFilter ();  
			return fixtureDef;  
		}  

		public override SurfaceFormat GetPixelFormat()  
		{  
			return SurfaceFormat.Bgra5551;  
		}  
	}  
}
