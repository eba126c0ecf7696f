/*
 * Declares a Stage subclass that adds no members and passes its content and stats unchanged to
 * Stage's constructor.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Cocos2D;

namespace Alien
{
    public class DesertStage : Stage
    {
        public DesertStage(GameContents content, StageStats stats) : base(content, stats)
        {
            
        }
    }
}
