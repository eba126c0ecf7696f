/*
 * Lets a listener register a GameLayer handler for stage statistics changes.
 */
using Cocos2D;

namespace Alien
{
	public interface IStageStatsPublisher
	{
		// event publisher registration
		void SubscribeStageStats(GameLayer.StageStatsChangeHandler handler); 
	}
}
