/*
 * Lets a listener subscribe to scoreboard changes through a GameLayer handler.
 */
namespace Alien
{
	public interface IScoreboardChangePublisher
	{
		void SubcribeScoreboardChange(GameLayer.ScoreboardChangeHandler handler); 
	}
}
