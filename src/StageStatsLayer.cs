/*
 * A HUD layer that shows collected and total crystals at the top right and the remaining time at
 * the top center, refreshed through a callback it subscribes on the publisher. Only the collected
 * count and the two time numbers are kept as fields, since the icon, the total and the slash never
 * change after construction.
 */
namespace Alien {
	using Cocos2D;
	
	public class StageStatsLayer : CMCCLayer {
		
		public const string FilenameCrystal = "stage_stat_crystal";
		
		private const int StatsOrderZ = 0;
		
		private readonly NumberSprite crystalCollected;
		private readonly NumberSprite timeSeconds;
		private readonly NumberSprite timeSubSeconds;
		
		public StageStatsLayer(IStageStatsPublisher publisher, StageStats initialStats) {
			
			publisher.SubscribeStageStats(OnStageStatsChanged);
			
			var winSize = CCDirector.SharedDirector.WinSize;
			var winWidth = winSize.Width;
			var winHeight = winSize.Height;
			var winCenterX = winWidth / 2;
			
			// Crystals read right to left: the icon near the right edge, the total left of it,
			// then the slash, then the collected count, each centered half its own width beyond
			// the previous item's edge.
			var sprCrystal = CacheManager.GetSpriteWithDefaults(ScreenOverlays.GetImagePath(FilenameCrystal));
			sprCrystal.PositionX = winWidth - sprCrystal.ContentSize.Width * 0.6f;
			sprCrystal.PositionY = winHeight -  sprCrystal.ContentSize.Height;
			AddChild(sprCrystal, StatsOrderZ);
			
			var crystalNumber = NumberSprite.GetNumberWithFourDigits(initialStats.CrystalsTotal);
			var halfWidto = crystalNumber.Width / 2;
			crystalNumber.CenterX = sprCrystal.PositionX - sprCrystal.ContentSize.Width / 2 - halfWidto;
			crystalNumber.CenterY = sprCrystal.PositionY;
			AddChild(crystalNumber, StatsOrderZ);
			
			var slashSprite = NumberSprite.GetSlash();
			var slashHalfWidth = slashSprite.Width / 2;
			slashSprite.CenterX = crystalNumber.CenterX - halfWidto - slashHalfWidth;
			slashSprite.CenterY = sprCrystal.PositionY;
			AddChild(slashSprite, StatsOrderZ);
			
			// Starts at 0 with one digit; later values come from OnStageStatsChanged.
			crystalCollected = NumberSprite.GetNumberWithOneDigit(0);
			var crystalCollectedHalfWidth = crystalCollected.Width / 2;
			crystalCollected.CenterX = slashSprite.CenterX - slashHalfWidth - crystalCollectedHalfWidth;
			crystalCollected.CenterY = sprCrystal.PositionY;
			AddChild(crystalCollected, StatsOrderZ);
			
			timeSeconds = NumberSprite.GetNumberWithFourDigits(initialStats.TimeLevelSeconds);
			var timeSecondsHalfWidth = timeSeconds.Width / 2;
			// The seconds end at the window center and the sub-second digit starts there, so
			// together they straddle the center.
			timeSeconds.CenterX = winCenterX - timeSecondsHalfWidth;
			timeSeconds.CenterY = winHeight - timeSeconds.Height;
			AddChild(timeSeconds, StatsOrderZ);
			
			timeSubSeconds = NumberSprite.GetNumberWithOneDigit(0);
			timeSubSeconds.DigitScale = 0.6f;
			timeSubSeconds.CenterX = winCenterX + timeSubSeconds.Width / 2;
			// The smaller sub-second digit is placed next to the seconds, with its vertical
			// position derived from the seconds' half height and its own scaled height.
			timeSubSeconds.CenterY = timeSeconds.CenterY - timeSeconds.Height / 2 + timeSubSeconds.Height * timeSubSeconds.DigitScale / 2f;
			AddChild(timeSubSeconds, StatsOrderZ);
		}
		
		private void OnStageStatsChanged(StageStats stats) {
			// Only a changed crystal count is animated; both time numbers are updated on every
			// call.
			if (crystalCollected.Number != stats.CrystalsCollected) {
				crystalCollected.UpdateWithAnimation(stats.CrystalsCollected);
			}
			timeSeconds.Update(stats.TimeLeftSeconds);
			timeSubSeconds.Update(stats.SubSecond);
		}
	}
}
