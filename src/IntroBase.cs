/*
 * Shared base for intro layers. It builds a scene from itself plus an optional skip-button layer,
 * caches the subclass's images before returning that scene, and runs background-music commands on
 * entry and exit. The constructor adds a camera node; OnEnter lets subclasses place it (by default
 * at the window center) and records that spot. PlayShakeAnimation makes the layer follow that node
 * within bounds and schedules a per-frame toggle that moves the node above and below the recorded
 * spot. PlayZoomAnimation scales the whole layer from one factor to another around a given anchor.
 */
using Cocos2D;

namespace Alien
{
	public abstract class IntroBase : CacheManagedCCLayer, IBackgoundSound
	{
		protected const string IntrosFolder = "Intros";
		public const float MediumDurationSeconds = 5f;
		public const float ShortDurationSeconds = 2f;
		private const int IntroLayerOrderZ = 0;
		private const int SkipButtonLayerOrderZ = 1;

		private CCNode cameraNode;
		private float initialCameraNodePosX;
		private float initialCameraNodePosY;
		private float cameraMoveY;
		private float cameraMoveDuration;
		private float nextDelta;
		private float currentDelta;
		private bool cameraIsUp;

		protected float AnimationInterval { get; set; }

		public static string GetImagePath(string image)
		{
			return CacheManagedCCLayer.GetImagePath(IntrosFolder, image);
		}

		public override void OnEnter()
		{
			base.OnEnter();
			Logger.Print(GetType(), "OnEnter()");
			// The returned node is ignored, so overrides must move the passed node in place before
			// its position is recorded as the shake origin.
			OnLoadCameraNode(cameraNode);
			initialCameraNodePosX = cameraNode.PositionX;
			initialCameraNodePosY = cameraNode.PositionY;
		}

		public override void OnEnterTransitionDidFinish()
		{
			base.OnEnterTransitionDidFinish();
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnEnter());
			// With SoundFxOn false, the enter command still runs and the music is stopped right
			// after it.
			if (!GameData.SharedData.SoundFxOn) GameSounds.SharedGameSounds.StopBackgroundMusic();
		}

		public override void OnExit()
		{
			Logger.Print(GetType(), "OnExit()");
			base.OnExit();
			// Clears only the plain sprite names this layer cached; subclasses remove their own
			// plist sheets.
			ClearTextureCacheOfLoadedSprites();
			GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnExit());
		}

		public override CCScene CustomScene
		{
			get { return GetScene(); }
		}

		public override bool HasCustomScene
		{
			get { return true; }
		}

		public virtual BackGroundMusicCommand GetMusicCommandOnEnter()
		{
			return BackGroundMusicCommand.KeepCurrent;
		}

		public virtual BackGroundMusicCommand GetMusicCommandOnExit()
		{
			return BackGroundMusicCommand.KeepCurrent;
		}

		public override RAMPriority GetLayerRAMPriority()
		{
			return RAMPriority.Low;
		}

		public override bool GetCanChangeRAMPriority()
		{
			return false;
		}

		protected IntroBase()
		{
			Logger.Print(GetType(), "In constructor");
			// Captured once here, so later changes to the director's interval, such as in a
			// subclass OnEnter, are not seen.
			AnimationInterval = (float)CCDirector.SharedDirector.AnimationInterval;
			cameraNode = new CCNode();
			// As a child, the camera node enters and exits with the layer, so its move actions run
			// while the intro is shown.
			base.AddChild(cameraNode);
		}

		private void SetUpFollowCamera(CCNode node, float boundWidth, float boundHeight)
		{
			CCRect bounds = new CCRect(0f, 0f, boundWidth, boundHeight);
			CCFollow follow = new CCFollow(node, bounds);
			// CCFollow scrolls this layer to keep the followed node in view, clamped to a
			// rectangle starting at the origin.
			RunAction(follow);
		}

		private void MoveCameraNodeUpOrDown(float dt)
		{
			// Frame time accumulates until it passes nextDelta. Then the deadline advances one
			// move duration and the direction flips. The first tick moves up, since nextDelta
			// starts at 0. Example: a 0.1 s duration at 60 fps toggles about every 6 frames.
			currentDelta += dt;
			if (currentDelta > nextDelta)
			{
				// The deadline advances only one duration per tick, so after a long frame the next
				// ticks toggle back to back until it catches up.
				nextDelta += cameraMoveDuration;
				if (cameraIsUp)
				{
					MoveCameraNodeDown();
				}
				else
				{
					MoveCameraNodeUp();
				}
				cameraIsUp = !cameraIsUp;
			}
		}

		private void MoveCameraNodeUp()
		{
			// Targets are absolute around the recorded origin, so repeated moves stay within plus
			// or minus cameraMoveY of it.
			CCPoint target = new CCPoint(initialCameraNodePosX, initialCameraNodePosY + cameraMoveY);
			CCMoveTo move = new CCMoveTo(cameraMoveDuration, target);
			cameraNode.RunAction(move);
		}

		private void MoveCameraNodeDown()
		{
			CCPoint target = new CCPoint(initialCameraNodePosX, initialCameraNodePosY - cameraMoveY);
			CCMoveTo move = new CCMoveTo(cameraMoveDuration, target);
			cameraNode.RunAction(move);
		}

		public CCScene GetScene()
		{
			Logger.Print(GetType(), "Getting scene for " + GetType() + "...");
			// The cache is filled when the scene is requested, before OnEnter fetches any sprites.
			LoadAssetsIntoCache();
			return CreateScene();
		}

		private CCScene CreateScene()
		{
			CCScene scene = new CCScene();
			scene.AddChild(this, IntroLayerOrderZ);
			if (OnAddSkipButtonLayer())
			{
				scene.AddChild(new SkipButtonLayer(), SkipButtonLayerOrderZ);
			}
			return scene;
		}

		protected void PlayZoomAnimation(float duration, float inScaleFactor, float outScaleFactor, CCPoint anchor)
		{
			// Sets the starting scale at once, along with the anchor the scaling pivots on.
			Scale = inScaleFactor;
			AnchorPoint = anchor;
			// CCScaleTo takes the absolute scale the layer ends at.
			RunAction(new CCScaleTo(duration, outScaleFactor));
		}

		protected void PlayShakeAnimation(float cameraMoveY, float cameraMoveIntervalMultiple, float winHeightScaleFactor)
		{
			this.cameraMoveY = cameraMoveY;
			// The duration is a multiple of the frame interval; at 60 fps a multiple of 6 gives
			// 0.1 seconds.
			cameraMoveDuration = (float)(CCDirector.SharedDirector.AnimationInterval * cameraMoveIntervalMultiple);
			CCSize winSize = CCDirector.SharedDirector.WinSize;
			// The bounds use the window width and a scaled window height; the height factor sets
			// how far the view may scroll vertically.
			SetUpFollowCamera(cameraNode, winSize.Width, winSize.Height * winHeightScaleFactor);
			// Runs every frame, and nothing in this class unschedules it.
			Schedule(MoveCameraNodeUpOrDown);
		}

		public virtual CCNode OnLoadCameraNode(CCNode cameraNode)
		{
			cameraNode.PositionX = CCDirector.SharedDirector.WinSize.Width / 2f;
			cameraNode.PositionY = CCDirector.SharedDirector.WinSize.Height / 2f;
			return cameraNode;
		}

		protected virtual bool OnAddSkipButtonLayer()
		{
			return true;
		}
	}
}
