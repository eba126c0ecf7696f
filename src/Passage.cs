/*
 * A wall that, when a character's fixture touches one of its sensor fixtures, moves that
 * character's body to a fixed destination while keeping the body's angle. The move is scheduled
 * with zero delay instead of being done inside the contact callback, because Box2D does not allow
 * a body's transform to change while the world is stepping.
 */
using System;
using Cocos2D;
using Box2D.Common;
using Box2D.Dynamics;

namespace Alien
{
    // Passage on the wall to other destination within level
    public class Passage : Wall
    {
        #region Properties
        private b2Vec2 Destination { get; set; }
        #endregion

        #region Methods
        /// <summary>
        /// Passes the requested sensor flag through unchanged. Warping below checks
        /// fixtureInternal.IsSensor.
        /// </summary>
        public override Boolean IsSensor(Boolean isSensor)
        {
            return isSensor;
        }

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            IHasBody hasBody = fixtureExternal.Body.UserData as IHasBody;
            Boolean isCharacter = (hasBody.GetBodyType() == BodyType.Character);
            if (isCharacter && fixtureInternal.IsSensor)
            {
                WarpBody(hasBody.GetBody());
            }
        }

        public Passage(GameObjectParameters param, b2Vec2 destination)
            : base(BodyType.VolcanoPassage, param)
        {
            Destination = destination;
        }

        private void WarpBody(GameBody body)
        {
            ScheduleOnce((float dt) =>
            {
                body.SetTransform(Destination, body.Angle);
            }, 0);
        }
        #endregion
    }
}
