/*
 * Physics-only game object: it has a body but no sprite, so HasSprite reports false. A subclass
 * names its Box2D body type, and SetBody asks BodyFactory to build the GameBody from fixture
 * definitions. AfterSetBody then stores this object as the body's UserData and runs the
 * OnAfterCreate hook. Shape, filter and sensor choices fall back to GameBody's default helpers,
 * and the contact and stage hooks are empty virtuals for subclasses to override.
 */
using System.Collections.Generic;
using Box2D.Common;
using Box2D.Dynamics;

namespace Alien
{
    public abstract class BodyObject : IHasBody, IGameObject
    {

        #region Fields
        /// <summary>
        /// Null until SetBody runs, and null again after RemoveBody; GetBody returns it as is.
        /// </summary>
        private GameBody gamebody;
        #endregion
        #region Abstract methods

        /// <summary>
        /// Each subclass picks the Box2D body type its body is built as, for example static for
        /// Border.
        /// </summary>
        public abstract b2BodyType Getb2BodyType();
        #endregion

        public bool HasSprite()
        {
            return false;
        }

        #region Virtual methods


        /// <summary>
        /// OnAfterCreate is called after everything is complete.  This should only be
        /// called once after a stage or objects is added to the layer.
        /// </summary>
        public virtual void OnAfterCreate()
        {
        }
        #endregion

        #region IGameObject Members

        /// <summary>
        /// Does nothing, because there is no sprite here whose position or angle would follow the
        /// body.
        /// </summary>
        public void SetPositionAndAngle(float X, float Y, float Angle)
        {
        }

        #endregion

        #region Constructors
        public BodyObject(BodyType type, GameObjectParameters gameparams)
        {
            // Name and ObjectBodyType are set before GameBody.InitWithWorld, so both are in place
            // when it receives this object.
            Name = gameparams.Name;
            ObjectBodyType = type;
            GameBody.InitWithWorld(this, gameparams);
        }




        #endregion


        #region IGameObject Members

        public bool GetIsBatchItem()
        {
            return false;
        }
        public void SetParent()
        {
        }
        #endregion
        #region IHasName Members
        public string Name { get; set; }

        public string GetName()
        {
            // Returns the text "null" rather than a null reference when no name was set.
            if (Name == null)
                return "null";
            return Name;
        }
        #endregion

        #region IHasSensor Members
        /// <summary>
        /// Ignores its argument and reports a non-sensor fixture unless a subclass overrides it.
        /// </summary>
        public virtual bool IsSensor(bool isSensor)
        {
            return false;
        }

        public virtual b2Filter GetFilter()
        {
            return GameBody.GetDefaultFilter();
        }

        public virtual void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
        {
            GameBody.SetDefaultShape(fixtureDef, vertices);
        }

        public virtual void SetShape(b2FixtureDef fixtureDef, float radius)
        {
            GameBody.SetDefaultShape(fixtureDef, radius);
        }

        #endregion

        #region IGameItem Members

        public virtual void OnStageStart()
        {
        }

        public virtual void OnStageCreate()
        {
        }


        public void RemoveBody()
        {
            // Because the field is reset to null, a second call does nothing, and GetBody returns
            // null afterwards.
            if (gamebody != null)
            {
                gamebody.RemoveBody();
                gamebody = null;
            }
        }
        public virtual bool IsAllowableParentObject(GameBody parent)
        {
            return false;
        }

        #endregion

        #region IHasGameBody Members

        public BodyType GetBodyType()
        {
            return ObjectBodyType;
        }

        public GameBody GetBody()
        {
            return gamebody;
        }

        public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs, bool isbullet)
        {
            gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs, isbullet);
            AfterSetBody();
        }

        public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs)
        {
            gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs);
            AfterSetBody();
        }

        /// <summary>
        /// UserData points back at this object so contact handlers can cast it to the game object.
        /// OnAfterCreate runs after every SetBody call, so building a body twice runs the hook
        /// twice.
        /// </summary>
        public void AfterSetBody()
        {
            gamebody.UserData = this;
            OnAfterCreate();
        }
        #endregion

        #region CustomGameObjectMembers

        public BodyType ObjectBodyType { get; set; }


        #endregion

        #region IHasContactListener Members

        public virtual void OnImpactEnd(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
        }

        public virtual void OnImpactInternalStart(b2Fixture fixture)
        {
        }

        public virtual void OnImpactInternalEnd(b2Fixture fixture)
        {
        }

        public virtual void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
           
        }

        #endregion
    }
}
