/*
 * Static trigger that shows the swipe tutorial overlay once, three seconds after the alien first
 * reaches it, and records in the shared game data that it has been shown.
 */
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework;


namespace Alien
{
    public class ActionTriggerSwipe : ActionTriggerBase
    {
        public ActionTriggerSwipe(GameObjectParameters parameters)
            : base(parameters)
        {
        }

        public override void OnTrigger(ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            if (!GameData.SharedData.TutorialSwipeShown)
            {
                GameLayer.Instance.ScheduleOnce(GameLayer.Instance.AddTutorialSwipeLayer, 3);

                // The flag is set at once, so further contacts during the 3-second wait do not
                // schedule a second overlay.
                GameData.SharedData.TutorialSwipeShown = true;
            }
        }
    }
}
