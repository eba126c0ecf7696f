using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;
using System.Linq;
using Box2D.Dynamics;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Collision;
using Box2D.Dynamics.Contacts;

namespace Alien
{
    public static class BodyFactory
    {
        // This belongs in the BodyFactory as the create body function 
        // uses b2FixtureDef and will presumably need to be altered 
        // if we change the physics library in the future
        public static GameBody CreateBody(IHasBody Object, GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs)
        {
            // Defaults to a non-bullet body; bullet bodies get continuous collision so fast
            // objects do not tunnel through thin fixtures.
            return CreateBody(Object, gameparams, fixtureDefs, false);
        }

        /// <summary>
        /// Any body the object already holds is destroyed first, so calling this again replaces the
        /// body instead of leaving the old one in the world.
        /// </summary>
        public static GameBody CreateBody(IHasBody GObject, GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs, bool isbullet)
        {
            CCLog.Log("Creating Body Started");
            GObject.RemoveBody();
            // The body definition must be complete before the world creates the body; Box2D copies
            // it on creation, so later edits to bodyDef have no effect.
            b2BodyDef bodyDef = CreateBodyDef(GObject, gameparams.GravityScale, gameparams.Location, gameparams.Angle, isbullet);
            GameBody body = new GameBody(GObject.GetBodyType(), gameparams.World, bodyDef);
            // The level parameters are copied onto the body so the mover logic can read power,
            // duration and start pose without going back to the parameters.
            body.ChildName = gameparams.Child;
            body.RUBEIndex = gameparams.RubeIndex;
            body.GameBodyType = GObject.GetBodyType();
            body.PowerX = gameparams.PowerX;
            body.PowerY = gameparams.PowerY;
            body.MoveDuration = gameparams.MoveDuration;
            // InitialLocation and InitialAngle are what MoveBackToStart, WarpToInitialLocation and
            // AtInitialLocation measure against.
            body.InitialLocation = gameparams.Location;
            body.InitialAngle = gameparams.Angle;
            // Fixtures go on last, after the body exists in the world; a null list leaves the body
            // with no fixtures.
            body.CreateFixtures(fixtureDefs);
            CCLog.Log("Creating Body Finished");
            return body;
        }

        public static b2BodyDef CreateBodyDef(IHasBody GObject, float gravityScale, b2Vec2 pos, float angle)
        {
            CCLog.Log("CreateBodyDef");
            return CreateBodyDef(GObject, gravityScale, pos, angle, false);
        }
        public static b2BodyDef CreateBodyDef(IHasBody Object, float gravityScale, b2Vec2 pos, float angle, bool isbullet)
        {
            CCLog.Log("var bodyDef = new b2BodyDef();");
            b2BodyDef bodyDef = new b2BodyDef();
            bodyDef.gravityScale = gravityScale;
            CCLog.Log("Body Position: " + pos.ToString());
            bodyDef.position.Set(pos.x, pos.y);
            bodyDef.angle = angle;
            // The object, not the parameters, decides static, kinematic or dynamic; SensorMover
            // always answers kinematic.
            bodyDef.type = Object.Getb2BodyType();
            bodyDef.bullet = isbullet;
            return bodyDef;
        }
        
        /// <summary>
        /// Builds a circle fixture; the object chooses the shape, the sensor flag and the collision
        /// filter.
        /// </summary>
        public static b2FixtureDef CreateFixture(IHasBody Object, float radius, float density, float friction, bool issensor)
        {
            b2FixtureDef fixture = new b2FixtureDef();
            Object.SetShape(fixture, radius);
            fixture.density = density;
            fixture.friction = friction;
            // Every fixture gets the same low bounce whatever the caller passes.
            fixture.restitution = 0.1f;
            fixture.isSensor = Object.IsSensor(issensor);
            fixture.filter = Object.GetFilter();
            // This overwrites the density argument set above, so every fixture ends up with
            // density 0.99.
            fixture.density = 0.99f;
            return fixture;
        }

        /// <summary>
        /// Polygon version of the circle fixture above, with the same bounce, filter and density
        /// rules.
        /// </summary>
        public static b2FixtureDef CreateFixture(IHasBody Object, b2Vec2[] vertices, float density, float friction, bool issensor)
        {
            b2FixtureDef fixture = new b2FixtureDef();
            Object.SetShape(fixture, vertices);
            fixture.density = density;
            fixture.friction = friction;
            fixture.restitution = 0.1f;
            fixture.isSensor = Object.IsSensor(issensor);
            fixture.filter = Object.GetFilter();
            // As in the circle version, the density argument is overwritten and every fixture gets
            // 0.99.
            fixture.density = 0.99f;
            return fixture;
        }
    }

    /// <summary>
    /// Wraps a Box2D body and adds game state: start pose, mover power, and an optional parent or
    /// child body that moves with it.
    /// </summary>
    public class GameBody
    {
        // Collision Categories are seperate from body type. they first determine if the object can 
        // collide with another objec then the body type is used to determine how they react with each other

        // I am not using masks because they are only useful when a collision category is active in more than one category
        // Simple version (not using masks now) Ex. If I want the cactus on the wall to stop the moving wall then;
        // 1. Wall is in moving category
        // 2. Character is not in moving category
        // 3. Cactus is in Cactis category and Game Object category
        // 4. Cactus can collide with moving category because it is in the Game Object Category

        // A more complicated version Ex. If I want to make the wall go through the cactis;
        // 1. Wall is in moving category and mask to not collide with non game objects
        // 2. Character is in game object category
        // 3. Cactus is in game object category
        // 4. All game objects can collide with the wall because they are in the Game Object category

        /// <summary>
        /// This is generally the only collision category. It is combined with some of the following cateogories.
        /// </summary>
        public const ushort CollisionCategoryCharacter                  = 0x0001;

        /// <summary>
        /// This can be combined with the character category however other game object are not included plus currently
        /// it is the easiest way to stop the character from sticking to things that shouldn't stick.
        /// </summary>
        public const ushort CollisionCategoryGameCollectables           = 0x0002;
        
        /// <summary>
        /// These are sensors that don't exist (as far as we know) in the rube files.
        /// </summary>
        public const ushort CollisionCategoryZoomZone                   = 0x0004;

        /// <summary>
        /// These are all game objects. They willl collider with characters and with other game objects
        /// but mover objects can colide with a mask of game objects.
        /// </summary>
        public const ushort CollisionCategoryGameObjects                = 0x0008;

        /// <summary>
        /// This is sensor based. So the character can collide with this, but the things it is trying to 
        /// specifically trigger with can also collide with this except for the character.  
        /// 
        /// BUG IN FFixBox2D;
        /// You must have the movement objects can collide with normal game objects filter value
        /// or the move action will also try to also affect the character. 
        /// </summary>
        public const ushort CollisionCategoryActionTrigger              = 0x0010;

        /// <summary>
        /// An icicle is a falling object that should break if it touches anything but the character.
        /// </summary>
        public const ushort CollisionCategoryIcicle                     = 0x0020;

        /// <summary>
        /// An icicle roof is the platform where icicles hang from. The reason this is not just 
        /// a normal roof is an icicle sensor is above roof which breaks, and 
        /// the icicle sensor doesnt have something to hang from.
        /// </summary>
        public const ushort CollisionCategoryIcicleRoof                 = 0x0040;
       
        /// <summary>
        /// These are currently stone vents that propel the character across the screen.
        /// The character collides with them nicely.
        /// </summary>
        public const ushort CollisionCategoryVent                       = 0x0080;

        /// <summary>
        /// These are invisible container walls that are for specific levels 
        /// where we want the character carefully contained to make for better splosions.
        /// </summary>
        public const ushort CollisionCategoryInvisibleContainer         = 0x0100;

        /// <summary>
        /// Not sure if I will use this. Currently it does nothing as mentioned above.
        /// </summary>
        public const ushort CollisionCategoryNullObject                 = 0x8000;

        public b2Fixture FixtureList
        {
            get
            {
                return Body.FixtureList;
            }
        }
        public Object UserData
        {
            get
            {
                return Body.UserData;
            }
            set
            {
                Body.UserData = value;
            }
        }
        public b2Vec2 LinearVelocity
        {
            get
            {
                return Body.LinearVelocity;
            }
            set
            {
                Body.LinearVelocity = value;
            }
        }
        public b2Vec2 Position
        {
            get
            {
                return Body.Position;
            }
        }
        public b2Vec2 WorldCenter
        {
            get
            {
                return Body.WorldCenter;
            }
        }
        public float AngularVelocity
        {
            get
            {
                return Body.AngularVelocity;
            }
            set
            {
                Body.AngularVelocity = value;
            }
        }
        public float Mass
        {
            get
            {
                return Body.Mass;
            }
            set
            {
                Body.Mass = value;
            }
        }
        public float Angle
        {
            get 
            {
                return Body.Angle;
            }
        }

        public void SetType(b2BodyType type)
        {
            Body.SetType(type);
        }

        public void ApplyLinearImpulse(b2Vec2 impulse, b2Vec2 point)
        {
            Body.ApplyLinearImpulse(impulse, point);
        }

        public void SetTransform(b2Vec2 position, float angle)
        {
            Body.SetTransform(position, angle);
        }

        public b2MassData GetMassData()
        {
            return Body.GetMassData();
        }

        public b2Vec2 InitialLocation { get; set; }
        public float InitialAngle { get; set; }
        public string ChildName { get; set; }
        public int RUBEIndex { get; set; }
        public BodyType GameBodyType { get; set; }
        public float PowerX { get; set; }
        public float PowerY { get; set; }
        public float MoveDuration { get; set; }
        private GameBody ChildGameBody;
        public GameBody ParentGameObject { get; set; }
        private b2Body Body;
        private b2World World;
        private b2Vec2 ParentChildOffSet;
        
        public GameBody(BodyType type, b2World world, b2BodyDef bodyDef)
        {
            World = world;
            // The world owns the body; RemoveBody hands it back through DestroyBody.
            Body = World.CreateBody(bodyDef);
            GameBodyType = type;
        }
        public void CreateFixtures(List<b2FixtureDef> fixtureDefs)
        {
            if (fixtureDefs != null)
            {
                foreach (b2FixtureDef fixtureDef in fixtureDefs)
                {
                    Body.CreateFixture(fixtureDef);
                }
            }
        }
        public bool IsInMotion
        {
            get
            {
                // A body counts as moving once either velocity component goes above 0.3; slower
                // drift counts as at rest.
                return Math.Abs(LinearVelocity.x) > 0.3f || Math.Abs(LinearVelocity.y) > 0.3f;
            }
        }
        public void RemoveBody()
        {
            World.DestroyBody(Body);
        }
        public void MakeStatic()
        {
            SetType(b2BodyType.b2_staticBody);
        }
        public void MakeDynamic()
        {
            SetType(b2BodyType.b2_dynamicBody);
        }
        public void MakeKinematic()
        {
            SetType(b2BodyType.b2_kinematicBody);
        }
        public float GetSpeed()
        {
            bool notused;
            return GetSpeed(out notused);
        }
        /// <summary>
        /// Picks the dominant axis. Ties, including a body at rest, fall into the horizontal
        /// branch, and zero velocity reports Left.
        /// </summary>
        public TravelTowards GetDirection()
        {
            // it is moving mostly up or down
            if (Math.Abs(LinearVelocity.x) < Math.Abs(LinearVelocity.y))
            {
                // is it moving up
                if (LinearVelocity.y > 0)
                {
                    // moving up
                    return TravelTowards.Top;
                }
                else
                {
                    // moving down
                    return TravelTowards.Bottom;
                }
            }
            else
            {
                // is it moving right
                if (LinearVelocity.x > 0)
                {
                    // moving right
                    return TravelTowards.Right;
                }
                else
                {
                    // moving left
                    return TravelTowards.Left;
                }
            }
        }
        /// <summary>
        /// True only if fixture1 is in an active, touching contact with one of this body's own
        /// fixtures, in either A/B order.
        /// </summary>
        public bool BodyOverLaps(b2Fixture fixture1)
        {
            for (b2ContactEdge ce = Body.ContactList; ce != null; ce = ce.Next)
            {
                for (b2Fixture fixture2 = Body.FixtureList; fixture2 != null; fixture2 = fixture2.Next)
                {
                    if ((ce.Contact.FixtureA == fixture1 && ce.Contact.FixtureB == fixture2) || (ce.Contact.FixtureA == fixture2 && ce.Contact.FixtureB == fixture1))
                    {
                        if (ce.Contact.IsTouching())
                        {
                            return true;
                        }
                    }
                }
            }
            return false;

        }
        /// <summary>
        /// Returns the first sensor fixture in Box2D's fixture list, or null if the body has none.
        /// </summary>
        public b2Fixture GetSensorFixture()
        {
            for (b2Fixture fixture = Body.FixtureList; fixture != null; fixture = fixture.Next)
            {
                if (fixture.IsSensor)
                {
                    return fixture;
                }
            }
            return null;
        }
        /// <summary>
        /// Rough area of the union of all fixture bounds, scaled by 32 and cut to a whole number.
        /// </summary>
        public long GetSize()
        {
            b2AABB aabb;
            aabb = new b2AABB();
            // The start box is inverted, so the first Combine takes that fixture's bounds; with no
            // fixtures the result is (-2000 * -2000 * 32) = 128000000.
            aabb.LowerBound = new b2Vec2(1000, 1000);
            aabb.UpperBound = new b2Vec2(-1000, -1000);
            for (b2Fixture fixture1 = Body.FixtureList; fixture1 != null; fixture1 = fixture1.Next)
            {
                // Uses child index 0, so each fixture contributes only its first child shape.
                b2AABB aabb1 = fixture1.GetAABB(0);
                aabb.Combine(ref aabb, ref aabb1);
            }
            return (long)((aabb.UpperBoundX - aabb.LowerBoundX) * (aabb.UpperBoundY - aabb.LowerBoundY) * 32);
        }
        public void SetAllFixturesSensor(bool newvalue)
        {
            for (b2Fixture fixture1 = Body.FixtureList; fixture1 != null; fixture1 = fixture1.Next)
            {
                fixture1.IsSensor = newvalue;
            }
        }
        public float GetSpeed(out bool xIsFaster)
        {
            float x = Math.Abs(LinearVelocity.x);
            float y = Math.Abs(LinearVelocity.y);
            // On a tie the y speed is returned and xIsFaster is false.
            xIsFaster = Math.Abs(LinearVelocity.x) > Math.Abs(LinearVelocity.y);
            if (xIsFaster)
            {
                return x;
            }
            else
            {
                return y;
            }
        }
        public void StopAllMotion()
        {
            LinearVelocity = new b2Vec2(0, 0);
            AngularVelocity = 0;
        }
        /// <summary>
        /// The offset is stored when the parent is set, so MoveBackToStart can put the child back
        /// at the same distance from the parent's current position.
        /// </summary>
        public void SetParentObject(IHasBody childobject, GameBody parent)
        {
            if (childobject.IsAllowableParentObject(parent))
            {
                ParentGameObject = parent;
                ParentChildOffSet = new b2Vec2(ParentGameObject.Position.x - Position.x, ParentGameObject.Position.y - Position.y);
            }
        }
        public void MatchParentMovment()
        {
            if (ParentGameObject != null)
            {
                // Keeps the child's own position, copies the parent's angle and carries the
                // parent's linear velocity; the offset is not reapplied here.
                SetTransform(Position, ParentGameObject.Angle);
                LinearVelocity = ParentGameObject.LinearVelocity;
            }
        }
        public void UnsetParentObject()
        {
            ParentGameObject = null;
            ParentChildOffSet = b2Vec2.Zero;
        }
        /// <summary>
        /// With no parent the body returns to its recorded start; with a parent it returns relative
        /// to where the parent is now.
        /// </summary>
        public void MoveBackToStart()
        {
            b2Vec2 startlocation;
            if (ParentGameObject == null)
            {
                startlocation = new b2Vec2(InitialLocation.x, InitialLocation.y);
            }
            else
            {
                startlocation = new b2Vec2(ParentGameObject.Position.x - ParentChildOffSet.x, ParentGameObject.Position.y - ParentChildOffSet.y);
            }
            SetTransform(startlocation, InitialAngle);
        }
        public float GetCollisionSpeedFromBody(GameBody body)
        {
            // A rough combined speed for impacts: the sum of absolute velocity components of both
            // bodies, for example (1,-2) and (0,3) give 6.
            return Math.Abs(body.LinearVelocity.x) + Math.Abs(body.LinearVelocity.y) + Math.Abs(LinearVelocity.x) + Math.Abs(LinearVelocity.y);
        }
        public b2Vec2 DistanceFromStartLocation()
        {
            return new b2Vec2(Position.x - InitialLocation.x, Position.y - InitialLocation.y);
        }
        public bool AtInitialLocation
        {
            get
            {
                return AtLocation(InitialLocation, 0.3f);
            }
        }
        /// <summary>
        /// The change is added to the current velocity, not set, and the same change goes to any
        /// attached child so both move together.
        /// </summary>
        public void SetNewVelocity(b2Vec2 velmod)
        {
            LinearVelocity = new b2Vec2(LinearVelocity.x + velmod.x, LinearVelocity.y + velmod.y);
            if (ChildGameBody != null)
            {
                ChildGameBody.LinearVelocity = new b2Vec2(ChildGameBody.LinearVelocity.x + velmod.x, ChildGameBody.LinearVelocity.y + velmod.y);
            }
        }
        public bool AtLocation(b2Vec2 location, float tolerence)
        {
            return Math.Abs(location.x - Position.x) < tolerence && Math.Abs(location.y - Position.y) < tolerence;
        }
        /// <summary>
        /// The first move uses the raw power; later moves use twice the power, negated when
        /// reversing. Example: PowerX 1.5 gives 1.5, then 3 forward or -3 back.
        /// </summary>
        public b2Vec2 GetVelocityModifier(bool reverse, bool firstmove)
        {
            float speedX;
            float speedY;
            if (firstmove)
            {
                speedX =  PowerX;
                speedY =  PowerY;
            }
            else if (reverse)
            {
                speedX = PowerX * -2;
                speedY = PowerY * -2;
            }
            else
            {
                speedX = PowerX * 2;
                speedY = PowerY * 2;
            }
            return new b2Vec2(speedX, speedY);
        }
        /// <summary>
        /// The child is looked up once by name and cached. It is registered as this body's child at
        /// that time, which only happens if the child accepts this parent.
        /// </summary>
        public GameBody GetObjectChildBody()
        {
            if (ChildGameBody == null && ChildName != null)
            {
                // The cast throws if a named object exists but is not an IHasBody.
                IHasBody childobject = (IHasBody)GameLayer.Instance.Stage.Content.GetGameObjectByName(ChildName);
                if (childobject != null)
                {
                    ChildGameBody = childobject.GetBody();
                }
                if (ChildGameBody != null)
                {
                    ChildGameBody.SetParentObject(childobject, this);
                }
            }
            return ChildGameBody;
        }
        public IHasBody GetObjectChild()
        {
            GameBody child = GetObjectChildBody();
            if (child == null)
            {
                return null;
            }
            return (IHasBody)child.UserData;
        }
        public void WarpToInitialLocation()
        {
            StopAllMotion();
            // Unlike MoveBackToStart, this resets the angle to zero, not to InitialAngle.
            SetTransform(InitialLocation, 0);
        }
        /// <summary>
        /// Lowers the spin toward zero in the given direction and clamps it at zero, so it never
        /// flips the spin to the other side.
        /// </summary>
        public void ChangeAngularVelocity(float howMuch, SpecialMoveDirection movedirection)
        {
            if (movedirection == SpecialMoveDirection.Left)
            {
                AngularVelocity += howMuch;
                if (AngularVelocity < 0)
                    AngularVelocity = 0f;
            }
            else
            {
                AngularVelocity -= howMuch;
                if (AngularVelocity > 0)
                    AngularVelocity = 0;
            }

        }
        public static void SetDefaultShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
        {
            b2PolygonShape box = new b2PolygonShape();
            // Box2D polygons need a convex outline and have a vertex limit; the vertex count comes
            // straight from the array.
            box.Set(vertices, vertices.Length);
            fixtureDef.shape = box;
        }
        public static void SetDefaultShape(b2FixtureDef fixtureDef, float radius)
        {
            b2CircleShape circle = new b2CircleShape();
            circle.Radius = radius;
            fixtureDef.shape = circle;
        }
        /// <summary>
        /// Default filter: the body is in the game object category and collides with characters,
        /// game objects and icicles.
        /// </summary>
        public static b2Filter GetDefaultFilter()
        {
            b2Filter filterdef = new b2Filter();
            filterdef.categoryBits = CollisionCategoryGameObjects;
            filterdef.maskBits = CollisionCategoryCharacter | CollisionCategoryGameObjects | CollisionCategoryIcicle;
            return filterdef;
        }
        /// <summary>
        /// A positive radius makes one circle fixture from the first entry of each array; otherwise
        /// FixtureCount polygons are built, so every array must hold at least that many entries.
        /// </summary>
        public static void InitWithWorld(IHasBody bodyobject, GameObjectParameters gameparams)
        {
            List<b2FixtureDef> fixtures = new List<b2FixtureDef>();
            if (gameparams.Radius > 0)
            {
                fixtures.Add(BodyFactory.CreateFixture(bodyobject, gameparams.Radius, gameparams.Densities[0], gameparams.Frictions[0], gameparams.IsSensors[0]));
            }
            else
            {
                for (int loop = 0; loop < gameparams.FixtureCount; loop++)
                {
                    fixtures.Add(BodyFactory.CreateFixture(bodyobject, gameparams.Vertices[loop], gameparams.Densities[loop], gameparams.Frictions[loop], gameparams.IsSensors[loop]));
                }
            }
            bodyobject.SetBody(gameparams, fixtures);
        }

    }
}
