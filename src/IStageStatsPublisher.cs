using Cocos2D;
using SocialNetwork;

namespace Alien
{
	/// <summary>
	/// Subscription point for stage statistics changes.
	/// </summary>
	public interface IStageStatsPublisher
	{
		// event publisher registration
		void SubscribeStageStats(GameLayer.StageStatsChangeHandler handler); 
	}
}
