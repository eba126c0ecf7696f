/*
 * Static physics sensor whose filter pairs it only with the Character category. When contact
 * starts, it makes its attached object the camera's zoom target if that object is an IZoomTarget.
 */
using Box2D.Dynamics;
using Cocos2D;
namespace Alien
{
    public class ZoomZone : BodyObject
    {
        public ZoomZone(GameObjectParameters parameters) : base(BodyType.ZoomZone, parameters)
        { }
        #region Implementation

        #region Abstract Class - GameBody
        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_staticBody;
        }

        public override b2Filter GetFilter()
        {
            return new b2Filter
            {
                categoryBits = (ushort)Catergory.Zoom,
                maskBits = (ushort)Mask.Character
            };
        }

        /// <summary>
        /// Always a sensor whatever the argument, so it detects overlap without pushing the
        /// character.
        /// </summary>
        public override bool IsSensor(bool isSensor)
        {
            return true;
        }

        public override void OnImpactStart(ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            // Objects that are not IZoomTarget are ignored, and the current target stays as it is.
            var zoomTarget = GetBody().GetObjectChild() as IZoomTarget;
            if (zoomTarget != null)
            {
                GameLayer.Instance.Stage.Content.ZoomFollow.SetNewTarget(zoomTarget);
            }
        }

        #endregion

        #endregion
    }
}
