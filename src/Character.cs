/*
 * Runs a physics-driven character that switches between an alien form and a ball form and plays
 * frame-by-frame sprite animations on top of its Box2D body. OnTick is the per-tick entry point.
 * When no animation is running, it either hands control to the subclass special move or picks a
 * form change from the body's velocity. Each Start method schedules a step callback that advances
 * the shared CurrentFrame through AnimateFrame; when the frames run out, the matching Stop method
 * unschedules it and clears InAnimation. Sensor fixtures keep contact counters that decide whether
 * a special move may begin. Lava contact replaces all animation with a looping burn and flame, and
 * sinking swaps in a one-shot flame that leads to a delayed form recovery.
 */
using System;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
	public abstract class Character : NodeObject
	{
		//private
		private const string Folder = "Character";

		//const animation data
		private const float MinSpeedForBecomingBall = 4; //for float checks
		/// <summary>
		/// Read only by CanZoomAfterChangeDir.
		/// </summary>
		private const float MinSpeedForMovingState = 1f; //for float checks

		//max frames
		private const int BecomeBallMaxFrame = 7; //because there are 7 frames of animation 
		private const int BecomeAlienMaxFrame = 7;
		private const int FlyMaxFrame = 9;
		private const int ImpactSideMaxFrame = 6;
		private const int ImpactTopMaxFrame = 6;
		private const int BurnedMaxFrame = 4;
		private const int BurnedFlameInMaxFrame = 4;
		private const int BurnedFlameOutMaxFrame = 2;

		//frame intervals
		private const float BecomeBallAnimationInterval = 1f / 20; //because length of animation is 1/3sec
		private const float BecomeAlienAnimationInterval = 1f / 20; //because length of animation is 1/3sec
		private const float FlyAnimationInterval = 1f / 15; //because length of animation is 0.6sec
		private const float ImpactSideAnimationInterval = 1f / 15; //because length of animation is 0.4sec
		private const float ImpactTopAnimationInterval = 1f / 15; //because length of animation is 0.4sec
		private const float BurnedAnimationInterval = 1f / 16; //length of animation is 1/4sec
		private const float BurnedFlameInAnimationInterval = 1f / 16;
		private const float BurnedFlameOutAnimationInterval = 1f / 16;

		//suffixes appended to filenames
		private const string DefaultSuffix = "_default";
		private const string BecomeBallSuffix = "_become";
		private const string BecomeAlienSuffix = "_reshape";
		private const string FlySuffix = "_fly";
		private const string ImpactSideSuffix = "_impactside";
		private const string ImpactTopSuffix = "_impacttop";
		private const string BurnedSuffix = "_burned";

		private const string CharacterPlistFilename = "character1.plist";
		private const string BurnedFlamePlistFolder =  "BurnedFlame";
		private const string BurnedFlamePlistName =    "character_burned_flame";
		private const string BurnedFlameInBase =       "character_burned_flame_in";
		private const string BurnedFlameOutBase =      "character_burned_flame_out";

		/// <summary>
		/// One frame index shared by every frame animation. It returns to 1 when AnimateFrame runs
		/// past its count, and in StopBurnedAnimation and StopAllAnimation. Form changes start only
		/// while InAnimation is false, which keeps two step callbacks from advancing this index
		/// together.
		/// </summary>
		protected int CurrentFrame = 1;

		//base filenames
		protected string BaseFileName;
		protected string AlienFileName;


		//animatons state
		private bool FlyRunning { get; set; }
		private bool BecomeAlienRunning { get; set; }
		private bool BecomeBallRunning { get; set; }
		private bool ImpactSideRunning { get; set; }
		private bool ImpactTopRunning { get; set; }
		private bool BurnedRunning { get; set; }
		private bool BurnedFlameRunning { get; set; }

		//boolean properties
		public bool InitSpecialMove { get; set; }
		public bool IsTouchingMover { get; set; }
		  //for enteringMover animation

		//boolean to prevent attempted additional deferrs, there can
		//  can be several collisions at time, because of bouncey nature of ball
		protected int BaseTouchingObjectCount;
		protected int CharacterTouchingObjectCount;

		public bool IsStuck { get; set; }

		public bool CharacterInContact
		{
			get
			{
				Logger.Print(this.GetType(), "Character touching object count: " + CharacterTouchingObjectCount);
				return CharacterTouchingObjectCount > 0;
			}
		}

		public bool CharacterBaseInContact
		{
			get { return BaseTouchingObjectCount > 0; }
		}

		//skipping ouch sound for first few ticks, because an ouch is always generated when becoming alien, since character touches wall during
		//  reshape animation
		private int TimeSinceLastOuch = 60;

		/// <summary>
		/// While true, OnTick skips the special move and all form changes.
		/// </summary>
		protected bool InAnimation { get; set; }
		public bool InBallForm { get; private set; }
		public bool InAlienForm { get; private set; }
		protected SpecialMoveDirection MoveDirection;
		
		/// <summary>
		/// The names come from GetCharacterNumber, which is called inside the base constructor
		/// before any subclass constructor body runs. For number 1, this gives the base name
		/// "character1" and AlienFileName "character1_default.png".
		/// </summary>
		protected Character() : 
			base(BodyType.Character)
		{
			//character always starts out as alien
			InAlienForm = true;
			InBallForm = false;

			BaseFileName = GetImageName(GetCharacterNumber());
			AlienFileName = BaseFileName + DefaultSuffix + ".png";

			PlistName = SpriteAnimationHelper.GetPListPath(Folder, BaseFileName);
		}

		/// <summary>
		/// Plist that every frame lookup in this class reads from, paired with a frame name.
		/// </summary>
		string PlistName;

		/// <summary>
		/// Only number 1 is mapped. Any other number returns null, so callers must check the
		/// result.
		/// </summary>
		public static Character GetCharacterByNumber(int characterNum)
		{
			if (characterNum == 1)
			{
				return new Character1();
			}
			return null;
		}
		
		/// <summary>
		/// Shows the default alien frame. CurrentFrame is not reset here.
		/// </summary>
		public void SetToDefaultFrame()
		{
			SpriteContainer.UpdateSpriteFrame(CacheManager.GetPListSpriteFrame(AlienFileName, PlistName));
		}

		public override string SpriteFileName
		{
			get { return AlienFileName; }
			// The assigned value is discarded; the name always comes from AlienFileName.
			set { } //you can only set this outside the class
		}

		/// <summary>
		/// Builds the sprite from the default alien frame and wraps it in a CharacterSprite. That
		/// wrapper later receives every frame update and the flame background animations.
		/// </summary>
		protected override void InitSprite(CCPoint pos, float scale, float opacity, bool flipX, float angle, int zOrder)
		{
			var sprite = CacheManager.GetSpriteFromPListFrame(AlienFileName, PlistName);
			sprite.SetPosition(pos.X, pos.Y);

			SpriteContainer = new CharacterSprite(this, sprite, pos, scale, opacity);
			ZOrder = zOrder;
			AddChild(sprite);

			CCLog.Log("Char Sprite Pos:" + sprite.Position.ToString());
		}

		protected abstract void SpecialOnTick();

		/// <summary>
		/// Sets the flag that makes the next idle OnTick run SpecialOnTick, and stores the
		/// direction the subclass reads later.
		/// </summary>
		public void ActivateSpecialMove(SpecialMoveDirection direction)
		{
			InitSpecialMove = true;
			UnStickObject();
			MoveDirection = direction;
		}
		
		public abstract void CreateCharacter(GameObjectParameters objectparams);

		public abstract float GetCharSensorRadius();

		public static string GetImageName(int characterNum)
		{
			return string.Format("character{0}", characterNum);
		}

		/// <summary>
		/// Static so the textures can be cached by number before any instance exists.
		/// </summary>
		public static void AddImagesToCache(int characterNum)
		{
			CacheManager.AddPlistTexture(GetImageName(characterNum), Folder, RAMPriority.High, false, CacheManager.DefaultSurfaceFormat, BodyType.Character);
		}

		public override void AddImagesToCache()
		{
			AddImagesToCache(GetCharacterNumber());
		}
		
		public override b2BodyType Getb2BodyType()
		{
			return b2BodyType.b2_dynamicBody;
		}

		public override bool IsSensor(bool isSensor)
		{
			return false;
		}

		/// <summary>
		/// The mask 127 lets the body collide with any category in the low seven bits.
		/// </summary>
		public override b2Filter GetFilter()
		{
			return new b2Filter
			{
				categoryBits = GameBody.CollisionCategoryCharacter,
				maskBits = 127
			};
		}


		/// <summary>
		/// Only the Volcano level preloads the flame plist that the lava animations use.
		/// </summary>
		public override void OnAfterCreate()
		{
			var playingLevel = GameData.SharedData.PlayingLevel;
			var level = LevelExtension.FromInt(playingLevel);

			switch (level)
			{
				case Level.Volcano:
					InitBurnedFlame();
					break;
			}
		}

		private void InitBurnedFlame()
		{
			string filenameDirectory = System.IO.Path.Combine(Folder, BurnedFlamePlistFolder);
			CacheManager.AddPlistTexture(BurnedFlamePlistName, filenameDirectory, RAMPriority.High, false);
		}

		/// <summary>
		/// Plays the hit sound only for walls, through CanPlayOuchSound's speed and tick limits.
		/// </summary>
		public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
			if (CanPlayOuchSound(bodyNode))
			{
				GameSounds.SharedGameSounds.PlayAlienHitSound();
				TimeSinceLastOuch = 0;
			}
		}

		public override void OnImpactEnd(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal) { }

		/// <summary>
		/// Non-sensor fixtures are ignored. The circle shape can only be the character sensor, and
		/// any other sensor shape is taken as the base sensor. Each increment is undone by the
		/// matching end event.
		/// </summary>
		public override void OnImpactInternalStart(b2Fixture fixture)
		{
			if (fixture.IsSensor)
			{
				if (fixture.ShapeType == b2ShapeType.e_circle)
				{
					CharacterTouchingObjectCount++;
				}
				else
				{
					BaseTouchingObjectCount++;
				}
			}
		}

		public override void OnImpactInternalEnd(b2Fixture fixture)
		{
			if (fixture.IsSensor)
			{
				if (fixture.ShapeType == b2ShapeType.e_circle)
				{
					CharacterTouchingObjectCount--;
				}
				else
				{
					BaseTouchingObjectCount--;
				}
			}
		}

		/// <summary>
		/// True while moving left, so the sprite faces the direction of travel.
		/// </summary>
		protected bool ShouldFlipX
		{
			get
			{
				return GetBody().LinearVelocity.x < 0;
			}
		}

		public bool CanZoomAfterChangeDir
		{
			get { return GetBody().GetSpeed() > MinSpeedForMovingState; }
		}

		/// <summary>
		/// Allowed when the circle sensor overlaps something or when the body is stuck on a
		/// kinematic or static object.
		/// </summary>
		public bool CanActivateSpecialMove
		{
			get
			{
				var isStuck = IsStuck;
				var charInContact = CharacterInContact;
				Logger.Print(this.GetType(), "character in contact: " + charInContact);
				Logger.Print(this.GetType(), "isStuck: " + isStuck);
				return charInContact || isStuck;
			}
		}

		/// <summary>
		/// Both axis speeds must be under 4, unless the character is on a mover. For example, a
		/// velocity of (3, -3.5) allows it, but (3, 5) does not.
		/// </summary>
		private bool CanBecomeAlien
		{
			get
			{
				var xVel = Math.Abs(GetBody().LinearVelocity.x);
				var yVel = Math.Abs(GetBody().LinearVelocity.y);

				return IsTouchingMover || (xVel < MinSpeedForBecomingBall && yVel < MinSpeedForBecomingBall);
			}
		}

		/// <summary>
		/// Any axis speed or spin above 4 allows it when not on a mover. At exactly 4, neither this
		/// nor CanBecomeAlien holds, so the current form stays.
		/// </summary>
		private bool CanBecomeBall
		{
			get
			{
				var xVel = Math.Abs(GetBody().LinearVelocity.x);
				var yVel = Math.Abs(GetBody().LinearVelocity.y);
				var rot = Math.Abs(GetBody().AngularVelocity);

				return !IsTouchingMover && (xVel > MinSpeedForBecomingBall || yVel > MinSpeedForBecomingBall || rot > MinSpeedForBecomingBall);
			}
		}

		/// <summary>
		/// Needs upward speed above 4, with horizontal speed under 4 and smaller than the vertical
		/// speed. For example, (2, 6) flies, while (2, -6) does not because it is falling.
		/// </summary>
		private bool CanFly
		{
			get
			{
				var xVel = Math.Abs(GetBody().LinearVelocity.x);
				var yVel = Math.Abs(GetBody().LinearVelocity.y);

				return !IsTouchingMover && xVel < yVel && xVel < MinSpeedForBecomingBall && GetBody().LinearVelocity.y > MinSpeedForBecomingBall;
			}
		}

		public void SetParentObject(GameBody parent)
		{
			GetBody().SetParentObject(this, parent);
		}

		/// <summary>
		/// Returns a stuck body to dynamic before a subclass applies its impulse.
		/// </summary>
		public virtual void RunSpecialMove()
		{
			if (IsStuck)
			{
				GetBody().MakeDynamic();
				IsStuck = false;
			}
		}

		/// <summary>
		/// Circle sensor with the subclass radius. Its sensor filter limits contacts to game
		/// objects, and it feeds CharacterTouchingObjectCount.
		/// </summary>
		protected b2FixtureDef SetupCharacterSensorFixture()
		{
			var fixtureDef = new b2FixtureDef();

			var shape = new b2CircleShape();
			shape.Radius = GetCharSensorRadius();
			fixtureDef.shape = shape;
			fixtureDef.friction = 0;
			fixtureDef.restitution = 0.1f;
			fixtureDef.isSensor = true;
			fixtureDef.filter = GetSensorFilter();
			return fixtureDef;
		}

		/// <summary>
		/// A trapezoid between y = -0.5 and y = -1.15 under the body centre. It detects ground
		/// contact for BaseTouchingObjectCount.
		/// </summary>
		protected b2FixtureDef SetupCharacterBaseSensor()
		{
			var fixtureDef = new b2FixtureDef();
			var verts = new b2Vec2[4];
			verts[0] = new b2Vec2(1.15f, -0.5f);
			verts[1] = new b2Vec2(-1.15f, -0.5f);
			verts[2] = new b2Vec2(-0.5f, -1.15f);
			verts[3] = new b2Vec2(0.5f, -1.15f);
			GameBody.SetDefaultShape(fixtureDef, verts);
			fixtureDef.density = 0;
			fixtureDef.friction = 0;
			fixtureDef.restitution = 0;
			fixtureDef.isSensor = true;
			fixtureDef.filter = GetSensorFilter();
			return fixtureDef;
		}

		//animation stuff

		public void ResolveHitterContact(Hitter hitter)
		{
			// Deferred with ScheduleOnce and a zero delay, so the warp runs after this contact
			// handling returns rather than inside it.
			System.Action<float> action = dt => WarpToInitialLocation();

			CCLog.Log("InAnimation: " + InAnimation);
			// Impact animations play only in ball form while no other animation runs.
			if (!InAnimation && InBallForm)
			{
				ResolveImpactAnimation();
			}

			// Warps back only when the character has left its start point, and the hitter named
			// "hitter1" is still at its own.
			if (!GetBody().AtInitialLocation && hitter.GetBody().AtInitialLocation && hitter.Name.Equals("hitter1"))
			{
				ScheduleOnce(action, 0);
			}
		}

		public void ResolveImpactAnimation()
		{
			bool sideImpact;
			// GetSpeed returns the speed into the body and reports through sideImpact which
			// animation set applies.
			float velocityIntoBody = GetBody().GetSpeed(out sideImpact);

			if (velocityIntoBody > MinSpeedForBecomingBall)
			{
				if (sideImpact)
				{
					StartImpactSideAnimation();
				}
				else
				{
					StartImpactTopAnimation();
				}
			}

		}

		/// <summary>
		/// The form flags switch at once, while the animation plays over the following ticks.
		/// </summary>
		private void BecomeBall()
		{
			StartBecomeBallAnimation();

			InAlienForm = false;
			InBallForm = true;
		}

		private void StartBecomeBallAnimation()
		{
			// The running flag keeps a repeated call from scheduling the same step twice.
			if (!BecomeBallRunning)
			{
				Schedule(BecomeBallAnimationStep, BecomeBallAnimationInterval);
				BecomeBallRunning = true;
				InAnimation = true;
			}
		}

		private void BecomeBallAnimationStep(float dt)
		{
			var animating = AnimateFrame(BecomeBallSuffix, BecomeBallMaxFrame);

			if (!animating)
			{
				StopBecomeBallAnimation();
			}
		}
		
		public void StopBecomeBallAnimation()
		{
			Unschedule(BecomeBallAnimationStep);
			BecomeBallRunning = false;
			InAnimation = false;
		}

		private void BecomeAlien()
		{
			StartBecomeAlienAnimation();

			InBallForm = false;
			InAlienForm = true;
		}

		private void StartBecomeAlienAnimation()
		{
			if (!BecomeAlienRunning)
			{
				((CharacterSprite)SpriteContainer).FlipX = ShouldFlipX;
				Schedule(BecomeAlienAnimationStep, BecomeAlienAnimationInterval);
				BecomeAlienRunning = true;
				InAnimation = true;
			}
		}

		private void BecomeAlienAnimationStep(float dt)
		{
			var animating = AnimateFrame(BecomeAlienSuffix, BecomeAlienMaxFrame);

			if (!animating)
			{
				StopBecomeAlienAnimation();
			}
		}
		
		public void StopBecomeAlienAnimation()
		{
			Unschedule(BecomeAlienAnimationStep);
			BecomeAlienRunning = false;
			InAnimation = false;
		}

		public void StartFlyAnimation()
		{
			if (!FlyRunning)
			{
				Schedule(FlyAnimationStep, FlyAnimationInterval);
				FlyRunning = true;
				InAnimation = true;
			}
		}

		/// <summary>
		/// When the 9 fly frames end, the character becomes a ball if it is fast enough. Otherwise
		/// it stays alien, and the next idle OnTick re-evaluates it.
		/// </summary>
		private void FlyAnimationStep(float delta)
		{		
			var animating = AnimateFrame(FlySuffix, FlyMaxFrame);

			if (!animating)
			{
				StopFlyAnimation();

				if (CanBecomeBall)
				{
					BecomeBall();
				}
			}
		}

		public void StopFlyAnimation()
		{
			Unschedule(FlyAnimationStep);
			FlyRunning = false;
			InAnimation = false;
		}

		private void StartImpactSideAnimation()
		{
			if (!ImpactSideRunning)
			{
				Schedule(ImpactSideAnimationStep, ImpactSideAnimationInterval);
				ImpactSideRunning = true;
				InAnimation = true;
			}
		}

		private void ImpactSideAnimationStep(float delta)
		{
			var animating = AnimateFrame(ImpactSideSuffix, ImpactSideMaxFrame);

			if (!animating)
			{
				StopImpactSideAnimation();
			}
		}

		public void StopImpactSideAnimation()
		{
			Unschedule(ImpactSideAnimationStep);
			ImpactSideRunning = false;
			InAnimation = false;
		}

		private void StartImpactTopAnimation()
		{
			if (!ImpactTopRunning)
			{
				Schedule(ImpactTopAnimationStep, ImpactTopAnimationInterval);
				ImpactTopRunning = true;
				InAnimation = true;
			}
		}

		private void ImpactTopAnimationStep(float delta)
		{
			var animating = AnimateFrame(ImpactTopSuffix, ImpactTopMaxFrame);

			if (!animating)
			{
				StopImpactTopAnimation();
			}
		}

		public void StopImpactTopAnimation()
		{
			Unschedule(ImpactTopAnimationStep);
			ImpactTopRunning = false;
			InAnimation = false;
		}

		private void StartBurnedAnimation()
		{
			// The burst sound and the cry, due 0.5 s later, play on every call, even if the burn
			// animation is already running.
			GameSounds.SharedGameSounds.PlayFlameBurst();
			ScheduleOnce(PlayCrySound, 0.5f);
			if (!BurnedRunning)
			{
				Schedule(BurnedAnimationStep, BurnedAnimationInterval);
				BurnedRunning = true;
				InAnimation = true;
			}
		}

		public void PlayCrySound(float delta)
		{			
			GameSounds.SharedGameSounds.PlayAlienCry();
			
		}

		/// <summary>
		/// The result of AnimateFrame is ignored, so frames loop: 1, 2, 3, 4, a tick with no
		/// change, then 1 again, until StopBurnedAnimation. Spin is zeroed on every step.
		/// </summary>
		private void BurnedAnimationStep(float dt)
		{
			AnimateFrame(BurnedSuffix, BurnedMaxFrame);
			GetBody().AngularVelocity = 0;
		}

		/// <summary>
		/// With unburned true, the form is chosen from the current velocity. With false, as
		/// StopAllAnimation passes, only state is cleared. If neither condition holds, the form
		/// flags stay as they were.
		/// </summary>
		private void StopBurnedAnimation(bool unburned)
		{
			Unschedule(BurnedAnimationStep);
			BurnedRunning = false;
			InAnimation = false;
			CurrentFrame = 1;

			if (unburned)
			{
				if (CanBecomeAlien)
				{
					BecomeAlien();
				}
				else if (CanBecomeBall)
				{
					BecomeBall();
				}
			}
		}

		/// <summary>
		/// The repeat variant loops with no callback, while the one-shot variant calls the selector
		/// when it finishes. If the sprite already has a background animation, no new one is added,
		/// but the running flag is still set.
		/// </summary>
		private void StartBurnedFlameAnimation(string burnedFlameBaseFilename, int burnedFlameMaxFrame, SpriteAnimation.OnFinishAnimation selector, bool shouldRepeat)
		{
			if (!BurnedFlameRunning)
			{
				var charSprite = (CharacterSprite)SpriteContainer;

				if (!charSprite.HasBackgroundAnimation)
				{
					var burnedFlameAnimation = (shouldRepeat)
											   ? (SpriteAnimation)(new SpriteFrameRepeatAnimation(BurnedFlamePlistName, burnedFlameBaseFilename, Folder, burnedFlameMaxFrame, BurnedFlameInAnimationInterval, new CCPoint(0,0), true))
											   : (SpriteAnimation)(new SpriteFrameAnimation(BurnedFlamePlistName, burnedFlameBaseFilename, Folder, burnedFlameMaxFrame, BurnedFlameInAnimationInterval, new CCPoint(0, 0), true, selector));

					charSprite.AddBackgroundAnimation(burnedFlameAnimation);
				}
				BurnedFlameRunning = true;
			}
		}

		/// <summary>
		/// Also cancels a pending flame-out, so a later burn starts without a stale timer.
		/// </summary>
		private void StopBurnedFlameAnimation()
		{
			((CharacterSprite)SpriteContainer).RemoveBackgroundAnimation();
			BurnedFlameRunning = false;

			UnscheduleBurnedFlameOutAction();
		}

		private void ScheduleBurnedFlameOutAction()
		{
			// The flag stops a second delay from being queued. The delay is random, between 1 and
			// 2 seconds.
			if (!BurnedFlameOutActionScheduled)
			{
				float delaySeconds = CCRandom.GetRandomFloat(1, 2);
				ScheduleOnce(BurnedFlameOutActionDelegate, delaySeconds);
				BurnedFlameOutActionScheduled = true;
			}
		}

		private void UnscheduleBurnedFlameOutAction()
		{
			if (BurnedFlameOutActionScheduled)
			{
				Unschedule(BurnedFlameOutActionDelegate);
				BurnedFlameOutActionScheduled = false; 
			}
		}

		/// <summary>
		/// Restores a form before removing the flame. StopBurnedFlameAnimation then clears the
		/// scheduled flag, so a later burn can schedule again.
		/// </summary>
		private void BurnedFlameOutActionDelegate(float dt)
		{
			StopBurnedAnimation(true);
			StopBurnedFlameAnimation();
		}

		bool BurnedFlameOutActionScheduled { get; set; }

		/// <summary>
		/// Does nothing unless InAnimation is set. Otherwise it stops each running animation
		/// through its own Stop method and resets the shared frame index.
		/// </summary>
		public void StopAllAnimation()
		{
			if (InAnimation)
			{
				if (BecomeBallRunning) StopBecomeBallAnimation();
				if (BecomeAlienRunning) StopBecomeAlienAnimation();
				if (FlyRunning) StopFlyAnimation();
				if (ImpactTopRunning) StopImpactTopAnimation();
				if (ImpactSideRunning) StopImpactSideAnimation();
				if (BurnedRunning) StopBurnedAnimation(false);
				if (BurnedFlameRunning) StopBurnedFlameAnimation();

				InAnimation = false;
				CurrentFrame = 1;
			}
		}

		/// <summary>
		/// Shows frame CurrentFrame and advances it. Past maxFrames, it resets to 1 and returns
		/// false without changing the sprite. With maxFrames 7, calls 1 to 7 show frames 1 to 7 and
		/// the eighth call returns false.
		/// </summary>
		protected bool AnimateFrame(string suffix, int maxFrames)
		{
			if (CurrentFrame <= maxFrames)
			{
				var nextFilename = SpriteAnimationHelper.GetFilename(BaseFileName + suffix, CurrentFrame);
				var frame = CacheManager.GetPListSpriteFrame(nextFilename, PlistName);
				SpriteContainer.UpdateSpriteFrame(frame);
				CurrentFrame++;
				return true;
			}
			CurrentFrame = 1;
			return false;
		}

		public virtual void OnTick()
		{
			TimeSinceLastOuch++;

			if (!InAnimation)
			{
				// A pending special move takes priority over form changes. In alien form, flying
				// is checked before the ball form, so a fast rise shows the fly frames first and
				// becomes a ball only when they finish.
				if (InitSpecialMove)
				{
					SpecialOnTick();
				}
				else if (InBallForm)
				{
					if (CanBecomeAlien)
					{
						BecomeAlien();
					}
				}
				else if (InAlienForm)
				{
					if (CanFly)
					{
						GameSounds.SharedGameSounds.PlaySoundAlienMidAir();
						StartFlyAnimation();
					}
					else if (CanBecomeBall)
					{
						BecomeBall();
					}
				}
			}

			//set the position based on parent
			GetBody().MatchParentMovment();
		}

		/// <summary>
		/// Clears whatever is playing, then starts the looping burn and a repeating flame-in
		/// background.
		/// </summary>
		public void OnLavaBeginContact()
		{
			StopAllAnimation();
			StartBurnedAnimation();
			StartBurnedFlameAnimation(BurnedFlameInBase, BurnedFlameInMaxFrame, null, true);
		}

		/// <summary>
		/// Swaps the looping flame for the one-shot flame-out. The flame-out's finish callback
		/// starts the random delay before recovery.
		/// </summary>
		public void OnLavaSinkBody()
		{
			StopBurnedFlameAnimation();
			StartBurnedFlameAnimation(BurnedFlameOutBase, BurnedFlameOutMaxFrame, ScheduleBurnedFlameOutAction, false);
		}
		
		/// <summary>
		/// Limits sensor contacts to the game-object category, unlike the body filter's wider mask.
		/// </summary>
		public b2Filter GetSensorFilter()
		{
			return new b2Filter
			{
				categoryBits = GameBody.CollisionCategoryCharacter,
				maskBits = GameBody.CollisionCategoryGameObjects
			};
		}

		private bool CanPlayOuchSound(GameBody body)
		{
			// Checks the body hit, and needs it moving and more than 60 ticks since the last ouch.
			return body.GameBodyType == BodyType.Wall && GetBody().GetSpeed() > 0 && TimeSinceLastOuch > 60;
		}

		private void WarpToInitialLocation()
		{			
			GetBody().WarpToInitialLocation();
		}

		public override void KinematicObject(float delta)
		{
			// While no special move is pending, runs the base behaviour and marks the body stuck.
			// That lets CanActivateSpecialMove pass, and RunSpecialMove later frees the body.
			if (!InitSpecialMove)
			{	
				base.KinematicObject(delta);//do kinematic functions
				IsStuck = true;
			}
		}

		public override void StaticObject(float delta)
		{
			if (!InitSpecialMove)
			{
				base.StaticObject(delta);
				IsStuck = true;
			}
		}

		public override bool IsAllowableParentObject(GameBody parent)
		{
			return parent.GameBodyType == BodyType.Mover || parent.GameBodyType == BodyType.SensorMover || parent.GameBodyType == BodyType.Escalator;
		}
		
		public abstract int GetCharacterNumber();
	}
}
