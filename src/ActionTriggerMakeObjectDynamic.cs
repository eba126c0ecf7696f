/*
 * Static trigger that, when touched, switches the body linked as its child to dynamic.
 */
using Box2D.Collision.Shapes;
using Box2D.Common;
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;

namespace Alien
{
    public class ActionTriggerMakeObjectDynamic : ActionTriggerBase
    {
        public ActionTriggerMakeObjectDynamic(GameObjectParameters parameters)
            : base(parameters)

        {
        }

        public override void OnTrigger(ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            // Box2D locks the world during contact callbacks, so the body-type change is deferred
            // to the next scheduler tick with a zero delay.
            GameLayer.Instance.ScheduleOnce(dt => this.GetBody().GetObjectChildBody().MakeDynamic(), 0);
        }
    }
}
