/*
 * Base for sprite game objects whose physics body is always dynamic. It adds a limit on impact
 * sounds. A collision faster than 2 plays the subclass's sound and then blocks further sounds. A
 * one-shot callback scheduled for half a second later clears the block.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Box2D.Common;
using Box2D.Collision.Shapes;
using Box2D.Dynamics;
using Box2D.Dynamics.Joints;
using Box2D.Collision;
using Box2D.Dynamics.Contacts;
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
    public abstract class DynamicObject : SpriteObject
    {
        public DynamicObject(BodyType type, GameObjectParameters param)
            : base(type, param)
        {

        }

        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_dynamicBody;
        }

        private bool CanPlaySound = true;

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            float impactVelocity = this.GetBody().GetCollisionSpeedFromBody(bodyNode);
            if (impactVelocity > 2f)
            {
                // The flag drops every hit during the 0.5 s window. For example, three fast
                // collisions within 0.2 s give one sound, since only the first finds CanPlaySound
                // true. A speed of exactly 2 never plays.
                if (this.CanPlaySound)
                {
                    this.CanPlaySound = false;
                    this.PlayImpactSound();
                    this.ScheduleOnce(this.SetCanPlaySoundTrue, 0.5f);
                }
            }
        }

        private void SetCanPlaySoundTrue(float delta)
        {
            CanPlaySound = true;
        }

        protected abstract void PlayImpactSound();
    }
}
