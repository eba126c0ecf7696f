/*
 * Bundles the construction settings for a physics-backed game object into one parameter object,
 * and defines the base for static sensor bodies that react when an alien touches them. A
 * GameObjectParameters is built in one of three ways. NewInstance gives empty defaults for the
 * caller to fill in field by field. One constructor describes a single fixture by a radius. The
 * other takes several polygon fixtures, with one array entry per fixture. ActionTriggerBase turns
 * every start-of-contact event into a call to the abstract OnTrigger, so each subclass only
 * supplies its own reaction.
 */
using System.Collections.Generic;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Microsoft.Xna.Framework;
using Cocos2D;
using Box2D.Dynamics;

namespace Alien
{
    public class GameObjectParameters
    {
        public string Name;
        public string Child;
        public string Sound;

        public b2World World;
        public b2Vec2 Location;

        /// <summary>
        /// Densities, Frictions and IsSensors are parallel arrays indexed by fixture, and Vertices
        /// holds one polygon per fixture; nothing here checks that their lengths agree with
        /// FixtureCount.
        /// </summary>
        public int FixtureCount;
        public List<b2Vec2[]> Vertices;
        public int RubeIndex;

        public float Radius;

        public float[] Densities;
        public float[] Frictions;
        public bool[] IsSensors;

        public float GravityScale;
        public float Angle;

        public int PowerX;
        public int PowerY;
        public float MoveDuration;
        public bool KeepMoving;

        public GameObjectParameters()
        {
        }

        /// <summary>
        /// Neither constructor sets the movement fields, so they stay at zero and false until this
        /// is called.
        /// </summary>
        public void SetMovementParameters(int powerX, int powerY, float moveduration, bool keepmoving)
        {
            PowerX = powerX;
            PowerY = powerY;
            MoveDuration = moveduration;
            KeepMoving = keepmoving;
        }
        
        /// <summary>
        /// Single-fixture form: the scalar density, friction and sensor flag become one-element
        /// arrays, so index 0 is read the same way as for multi-fixture objects; Vertices stays
        /// null and the radius describes the shape.
        /// </summary>
        public GameObjectParameters(string name, string child, string sound, b2World world, b2Vec2 location,
            float radius,
            float density, float friction, bool isSensor, 
            float gravityScale,
            float angle,
            int rubeIndex)
        {
            this.Name = name;
            this.Child = child;
            this.Sound = sound;
            this.World = world;
            this.Location = location;
            this.FixtureCount = 1;
            this.Vertices = null;
            this.Radius = radius;
            this.Densities = new float[1] { density };
            this.Frictions = new float[1] { friction };
            this.IsSensors = new bool[1] { isSensor };

            this.GravityScale = gravityScale;
            this.Angle = angle;
            this.RubeIndex = rubeIndex;
        }

        /// <summary>
        /// The caller's list and arrays are stored by reference, so later changes to them show
        /// through; Radius keeps its default of 0.
        /// </summary>
        public GameObjectParameters(string name, string child, string sound, b2World world, b2Vec2 location
            , int fixtureCount, List<b2Vec2[]> vertices, float[] densities, float[] frictions, bool[] isSensors
            , float gravityScale, float angle, int rubeIndex)
        {
            this.Name = name;
            this.Child = child;
            this.Sound = sound;
            this.World = world;
            this.Location = location;
            this.FixtureCount = fixtureCount;
            this.Vertices = vertices;
            this.Densities = densities;
            this.Frictions = frictions;
            this.IsSensors = isSensors;
            this.GravityScale = gravityScale;
            this.Angle = angle;
            this.RubeIndex = rubeIndex;
        }

        /// <summary>
        /// Strings become empty and the arrays get one zeroed element, so none of these is null;
        /// FixtureCount, Radius, GravityScale, Angle and RubeIndex stay 0 until the caller assigns
        /// them.
        /// </summary>
        public static GameObjectParameters NewInstance(b2World world)
        {
            GameObjectParameters parameters = new GameObjectParameters();
            
            parameters.Name = "";
            parameters.Child = "";
            parameters.Sound = "";
            parameters.World = world;
            parameters.Location = new b2Vec2(0, 0);
            parameters.Vertices = new List<b2Vec2[]>();
            parameters.Densities = new float[1];
            parameters.Frictions = new float[1];
            parameters.IsSensors = new bool[1];

            return parameters;
        }
    }
    public abstract class ActionTriggerBase : BodyObject
    {
        public abstract void OnTrigger(ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral);

        public ActionTriggerBase(GameObjectParameters parameters)
            : base(BodyType.ActionTrigger, parameters)
        {
        }

        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_staticBody;
        }

        /// <summary>
        /// In a Box2D filter, two fixtures collide only when each one's mask contains the other's
        /// category, so with mask Alien only alien-category fixtures produce contacts with a
        /// trigger.
        /// </summary>
        public override b2Filter GetFilter()
        {
            return new b2Filter()
            {
                categoryBits = (ushort)CategoryBits.ActionTrigger,
                maskBits = (ushort)CategoryBits.Alien
            };
        }

        /// <summary>
        /// The argument is ignored, so a trigger reports overlaps but never pushes bodies apart.
        /// </summary>
        public override bool IsSensor(bool issensor)
        {
            return true;
        }
        /// <summary>
        /// Only the start of a contact is forwarded; this base reacts to nothing when a contact
        /// ends.
        /// </summary>
        public override void OnImpactStart(ContactListener listen
            , GameBody pObject
            , b2Fixture pFixtureExternal
            , b2Fixture pFixtureInteral)
        {
            OnTrigger(listen, pObject, pFixtureExternal, pFixtureInteral);
        }
    }
}
