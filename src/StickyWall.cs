/*
 * A wall that pins whatever touches it by calling MakeStatic on the owner of the touching body,
 * trying NodeObject first and SpriteObject second. Contacts whose user data is neither type are
 * left alone.
 */
using Microsoft.Xna.Framework.Graphics;
using Box2D.Dynamics;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Cocos2D;

namespace Alien
{
    /// <summary>
    /// Wall(platform, hill) which sticks characters and objects when they contact with it
    /// </summary>
    public class StickyWall : Wall
    {
        public StickyWall(GameObjectParameters param)
            : base(BodyType.StickyWall, param)
        {
        }

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            // Reads the user data of bodyNode, whereas Passage and Vent read it from the external
            // fixture's body.
            NodeObject nodeObject = bodyNode.UserData as NodeObject;
            if (nodeObject != null)
            {
                nodeObject.MakeStatic();
            }
            else
            {
                SpriteObject spriteObject = bodyNode.UserData as SpriteObject;
                if (spriteObject != null)
                {
                    spriteObject.MakeStatic();
                }
            }
        }
    }
}
