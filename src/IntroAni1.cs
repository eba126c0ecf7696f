/*
 * First animated intro. It queues six static images for caching and loads two plist frame sheets
 * directly. On entry it lays out planets, a UFO and a looping background over an outline image,
 * each placed at a fraction of the window size. Timed callbacks then drift three planets and the
 * UFO a few points over five seconds and add a looping smoke animation beside the UFO after three
 * seconds. IntroManager is asked for the next scene after MediumDurationSeconds. The plist sheets
 * are removed again in OnExit, so they stay loaded only while this layer is on stage.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class IntroAni1 : IntroBase
	{
		private const string FilenameEarth = "intro1_earth";
		private const string FilenameMars = "intro1_mars";
		private const string FilenameJupiter = "intro1_jupiter";
		private const string FilenameMercury = "intro1_mercury";
		private const string FilenameOutline = "intro1_outline";
		private const string FilenameUfo = "intro1_ufo";
		private const string BaseFilenameSmoke = "intro1_smoke";
		private const string BaseFilenameBg = "intro1_bg";
		/// <summary>
		/// Frame counts handed to SpriteFrameRepeatAnimation for the smoke and background sheets.
		/// </summary>
		private const int SmokeMaxFrame = 8;
		private const int BgMaxFrame = 8;

		private CCSprite ufoSprite;
		private CCSprite earthSprite;
		private CCSprite jupiterSprite;
		private CCSprite marsSprite;

		public override List<string> OnLoadSprites(List<string> spriteNames)
		{
			spriteNames.Add(GetImagePath(FilenameEarth));
			spriteNames.Add(GetImagePath(FilenameMars));
			spriteNames.Add(GetImagePath(FilenameJupiter));
			spriteNames.Add(GetImagePath(FilenameMercury));
			spriteNames.Add(GetImagePath(FilenameOutline));
			spriteNames.Add(GetImagePath(FilenameUfo));
			return spriteNames;
		}

		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
		{
			// The sheets go straight to CacheManager here rather than into spriteFrameNames, so
			// the returned dictionary stays empty and PrepareSpritesForCache expands nothing for
			// them.
			CacheManager.AddPlistTexture(BaseFilenameSmoke, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
			CacheManager.AddPlistTexture(BaseFilenameBg, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
			return spriteFrameNames;
		}

		public override void OnExit()
		{
			base.OnExit();
			// These plists are not in LoadedSpriteNames, so the base cache clear does not cover
			// them; they are removed here by base name and folder.
			CacheManager.RemovePList(BaseFilenameSmoke, IntrosFolder);
			CacheManager.RemovePList(BaseFilenameBg, IntrosFolder);
		}

		public override void OnEnter()
		{
			base.OnEnter();
			// This runs after the constructor, so the AnimationInterval property passed to the
			// animations below still holds the director's earlier value, not 0.1.
			CCDirector.SharedDirector.AnimationInterval = 0.1;
			CCSize winSize = CCDirector.SharedDirector.WinSize;
			float centerX = winSize.Width * 0.5f;
			float centerY = winSize.Height * 0.5f;

			CCSprite outline = GetSpriteFromImage(GetImagePath(FilenameOutline));
			outline.PositionX = centerX;
			outline.PositionY = centerY;

			CCPoint center = new CCPoint(centerX, centerY);
			SpriteFrameRepeatAnimation background = new SpriteFrameRepeatAnimation(BaseFilenameBg, IntrosFolder, BgMaxFrame, AnimationInterval, center, true, true);

			earthSprite = GetSpriteFromImage(GetImagePath(FilenameEarth));
			// Example on an 800x480 window: Earth sits at (150, 150).
			earthSprite.PositionX = winSize.Width * 0.1875f;
			earthSprite.PositionY = winSize.Height * 0.3125f;

			marsSprite = GetSpriteFromImage(GetImagePath(FilenameMars));
			marsSprite.PositionX = winSize.Width * 0.875f;
			marsSprite.PositionY = winSize.Height * 0.9125f;

			CCSprite mercury = GetSpriteFromImage(GetImagePath(FilenameMercury));
			mercury.PositionX = winSize.Width * 0.7875f;
			mercury.PositionY = winSize.Height * 0.7875f;

			jupiterSprite = GetSpriteFromImage(GetImagePath(FilenameJupiter));
			jupiterSprite.PositionX = winSize.Width * 0.8125f;
			jupiterSprite.PositionY = winSize.Height * 0.45f;

			ufoSprite = GetSpriteFromImage(GetImagePath(FilenameUfo));
			ufoSprite.PositionX = winSize.Width * 0.625f;
			ufoSprite.PositionY = winSize.Height * 0.625f;

			// Plain sprites use base.AddChild. The Z orders stack the outline at the back, then
			// the background animation, then the planets, with the UFO on top; the smoke later
			// joins at 3.
			base.AddChild(outline, 0);
			AddChild(background, 1);
			base.AddChild(earthSprite, 2);
			base.AddChild(marsSprite, 2);
			base.AddChild(mercury, 2);
			base.AddChild(jupiterSprite, 2);
			base.AddChild(ufoSprite, 3);

			// A zero-delay ScheduleOnce defers the moves to a scheduler tick instead of running
			// them inside OnEnter.
			ScheduleOnce(MovePlanets, 0f);
			ScheduleOnce(MoveUfo, 0f);
			ScheduleOnce(PlaySmokeFX, 3f);
			Logger.Print(GetType(), "Transitioning to the next scene...");
			// The transition is timed from entry, so it fires at 5 seconds whatever the state of
			// the smoke or the moves.
			ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
		}

		private void MovePlanets(float dt)
		{
			// Targets are relative to the current position: Earth drifts 4 right, Mars 4.5 left
			// and Jupiter 3.75 left, each over 5 seconds.
			CCPoint earthTarget = new CCPoint(earthSprite.PositionX + 4f, earthSprite.PositionY);
			CCMoveTo earthMove = new CCMoveTo(5f, earthTarget);
			CCPoint marsTarget = new CCPoint(marsSprite.PositionX - 4.5f, marsSprite.PositionY);
			CCMoveTo marsMove = new CCMoveTo(5f, marsTarget);
			CCPoint jupiterTarget = new CCPoint(jupiterSprite.PositionX - 3.75f, jupiterSprite.PositionY);
			CCMoveTo jupiterMove = new CCMoveTo(5f, jupiterTarget);
			earthSprite.RunAction(earthMove);
			marsSprite.RunAction(marsMove);
			jupiterSprite.RunAction(jupiterMove);
		}

		private void MoveUfo(float dt)
		{
			// On an 800x480 window the UFO goes from (500, 300) to (493.5, 290.25) over 5 seconds.
			CCPoint target = new CCPoint(ufoSprite.PositionX - 6.5f, ufoSprite.PositionY - 9.75f);
			CCMoveTo move = new CCMoveTo(5f, target);
			ufoSprite.RunAction(move);
		}

		private void PlaySmokeFX(float dt)
		{
			CCSize ufoSize = ufoSprite.ContentSize;
			// With a centered anchor this is the UFO's lower-right corner at its partly moved
			// position; a 40x20 UFO at (496, 294) puts the smoke at (516, 284).
			float smokeX = ufoSprite.PositionX + ufoSize.Width / 2f;
			float smokeY = ufoSprite.PositionY - ufoSize.Height / 2f;
			CCPoint smokePosition = new CCPoint(smokeX, smokeY);
			SpriteFrameRepeatAnimation smoke = new SpriteFrameRepeatAnimation(BaseFilenameSmoke, IntrosFolder, SmokeMaxFrame, AnimationInterval, smokePosition, true, true);
			AddChild(smoke, 3);
		}

		public override BackGroundMusicCommand GetMusicCommandOnEnter()
		{
			return BackGroundMusicCommand.ChangeToIntro;
		}
	}
}
