/*
 * A stage that adds nothing to the base Stage behaviour.
 */
using Cocos2D;

namespace Alien
{
	public class ForestStage : Stage
	{
		public ForestStage(GameContents content, StageStats stats):base(content, stats)
		{
		}
	}
}
