/*
 * Plays one intro scene: a background, an alien-and-ground picture, a looping bubble and a fire
 * effect, placed as fractions of the window size. OnLoadSprites and OnLoadSpriteFrames register
 * the images and frame plists before the scene runs, and OnExit removes the plists again. Two
 * seconds after entry, the starting fire is replaced by a second looping fire, and after
 * MediumDurationSeconds the intro manager moves on.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class IntroAni7 : IntroBase
	{
		private const string FilenameBg = "intro7_bg";
		private const string BaseFilenameBubble = "intro7_bubble";
		private const string BaseFilenameStartFire = "intro7_start_fire";
		private const string BaseFilenameSubsequentFire = "intro7_subsequent_fire";
		private const string FilenameAlienAndGround = "intro7_alien_and_ground";
		
		private const int BubbleMaxFrame = 2;
		private const int StartFireMaxFrame = 6;
		private const int SubsequentFireMaxFrame = 3;

		/// <summary>
		/// Fractions of the window size. For example, on a 1000 by 800 window, the starting fire
		/// sits at (425, 520).
		/// </summary>
		private const float StartFireFxWinPercentageX = 425f / 1000f;
		private const float StartFireFxWinPercentageY = 650f / 1000f;
		private const float SubsequentFireFxWinPercentageX = 450f / 1000f;
		private const float SubsequentFireFxWinPercentageY = 650f / 1000f;

		/// <summary>
		/// Kept as a field so PlaySubsequentFireFx can remove it later.
		/// </summary>
		SpriteFrameAnimation startFireFx;

		public override List<string> OnLoadSprites(List<string> spriteNames)
		{
			spriteNames.Add(GetImagePath(FilenameBg));
			spriteNames.Add(GetImagePath(FilenameAlienAndGround));

			return spriteNames;
		}

		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
		{
			// Frame plists are cached here and unloaded again in OnExit. The passed dictionary is
			// returned unchanged.
			CacheManager.AddPlistTexture(BaseFilenameBubble, IntrosFolder, RAMPriority.High, false);
			CacheManager.AddPlistTexture(BaseFilenameStartFire, IntrosFolder, RAMPriority.High, false);
			CacheManager.AddPlistTexture(BaseFilenameSubsequentFire, IntrosFolder, RAMPriority.High, false);

			return spriteFrameNames;
		}

		public override void OnExit()
		{
			base.OnExit();

			CacheManager.RemovePList(BaseFilenameBubble, IntrosFolder);
			CacheManager.RemovePList(BaseFilenameStartFire, IntrosFolder);
			CacheManager.RemovePList(BaseFilenameSubsequentFire, IntrosFolder);

			// Sets the director's frame interval to 1/48 s on leaving the scene.
			CCDirector.SharedDirector.AnimationInterval = 1.0 / 48;
		}

		public override void OnEnter()
		{
			base.OnEnter();
			
			var winSize = CCDirector.SharedDirector.WinSize;
			var positionX = winSize.Width/2;
			var positionY = winSize.Height/2;
			
			var bgSprite = GetSpriteFromImage(GetImagePath(FilenameBg));
			bgSprite.PositionX = positionX;
			bgSprite.PositionY = positionY;
			
			var alienAndGroundSprite = GetSpriteFromImage(GetImagePath(FilenameAlienAndGround));
			alienAndGroundSprite.PositionX = positionX;
			// The alien and ground picture sits at a quarter of the window height, below the
			// centred background.
			alienAndGroundSprite.PositionY = positionY / 2;
			
			var startFireFxPointX = winSize.Width * StartFireFxWinPercentageX;
			var startFireFxPointY = winSize.Height * StartFireFxWinPercentageY;
			var startFireFxPoint = new CCPoint(startFireFxPointX, startFireFxPointY);
			startFireFx = new SpriteFrameRepeatAnimation(BaseFilenameStartFire, IntrosFolder, StartFireMaxFrame, AnimationInterval, startFireFxPoint, true, true);

			var bubblePoint = new CCPoint(positionX, positionY);
			var bubbleSprite = new SpriteFrameRepeatAnimation(BaseFilenameBubble, IntrosFolder, BubbleMaxFrame, AnimationInterval, bubblePoint, true, true);
			
			// Z orders run from -3 to 0, so the background is drawn first and the bubble last.
			AddChild(bgSprite, -3);
			AddChild(alienAndGroundSprite, -2);
			AddChild(startFireFx, -1);
			AddChild(bubbleSprite, 0);
			
			ScheduleOnce(PlaySubsequentFireFx, 2f);
			ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
		}

		private void PlaySubsequentFireFx(float dt)
		{
			// The starting fire is removed first so only one fire is shown, and the new one takes
			// its z order of -1.
			RemoveChild(startFireFx, false);
			
			var winSize = CCDirector.SharedDirector.WinSize;
			var fxPointX = winSize.Width * SubsequentFireFxWinPercentageX;
			var fxPointY = winSize.Height * SubsequentFireFxWinPercentageY;
			var fxPoint = new CCPoint(fxPointX, fxPointY);
			var subsequentFireFx = new SpriteFrameRepeatAnimation(BaseFilenameSubsequentFire, IntrosFolder, SubsequentFireMaxFrame, AnimationInterval, fxPoint, true, true);
			AddChild(subsequentFireFx, -1);
		}
	}
}
