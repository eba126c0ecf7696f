/*
 * Opening logo intro. It caches and centers one background image, sets up game data, and asks
 * IntroManager for the next scene after ShortDurationSeconds. It adds no skip button and sends
 * Silence to the background music on both entry and exit.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class IntroLogo : IntroBase
	{
		private const string FilenameBg = "IntroLayer";

		public override void OnEnter()
		{
			base.OnEnter();
			CCSize winSize = CCDirector.SharedDirector.WinSize;
			CCSprite background = GetSpriteFromImage(GetImagePath(FilenameBg));
			background.PositionX = winSize.Width / 2f;
			background.PositionY = winSize.Height / 2f;
			base.AddChild(background);
			// Game data is set up while the logo shows, before the transition is scheduled.
			GameData.SharedData.SetupGameData();
			ScheduleOnce(IntroManager.Instance.MakeTransition, ShortDurationSeconds);
		}

		public override List<string> OnLoadSprites(List<string> spriteNames)
		{
			spriteNames.Add(GetImagePath(FilenameBg));
			return spriteNames;
		}

		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
		{
			return spriteFrameNames;
		}

		protected override bool OnAddSkipButtonLayer()
		{
			return false;
		}

		public override BackGroundMusicCommand GetMusicCommandOnEnter()
		{
			return BackGroundMusicCommand.Silence;
		}

		public override BackGroundMusicCommand GetMusicCommandOnExit()
		{
			return BackGroundMusicCommand.Silence;
		}
	}
}
