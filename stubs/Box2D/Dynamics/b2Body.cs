// Stand-in for Box2D's b2Body: position, angle, velocities, mass and fixtures of one body in the stand-in world.
using System.Collections.Generic;
using System.Numerics;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Box2D.Dynamics.Contacts;

namespace Box2D.Dynamics
{
    public class b2Body
    {
        // Set from the solid fixtures when they change or the body turns dynamic; the game may overwrite it.
        public float Mass;

        internal readonly b2World World;
        internal readonly List<b2Fixture> Fixtures = new List<b2Fixture>();
        internal b2BodyType Type;
        internal Vector2 Origin, Velocity, LocalCenter;
        internal float Rotation, Spin, GravityScale, Inertia;
        internal bool Destroyed;
        internal int Order;
        internal b2Body next, prev;

        /// <summary>
        /// def.bullet is ignored, whereas Box2D gives bullet bodies continuous collision against
        /// other dynamic bodies.
        /// </summary>
        internal b2Body(b2World world, b2BodyDef def, int order)
        {
            World = world;
            Type = def.type;
            Origin = def.position.V;
            Rotation = def.angle;
            GravityScale = def.gravityScale;
            Order = order;
        }

        public object UserData { get; set; }

        public b2Vec2 Position
        {
            get { return b2Vec2.From(Origin); }
        }

        public float Angle
        {
            get { return Rotation; }
        }

        public b2Vec2 WorldCenter
        {
            get { return b2Vec2.From(Center); }
        }

        public b2Vec2 LinearVelocity
        {
            get { return b2Vec2.From(Velocity); }
            set
            {
                if (Type != b2BodyType.b2_staticBody)
                {
                    Velocity = value.V;
                }
            }
        }

        public float AngularVelocity
        {
            get { return Spin; }
            set
            {
                if (Type != b2BodyType.b2_staticBody)
                {
                    Spin = value;
                }
            }
        }

        public b2Body Next
        {
            get { return next; }
        }

        public b2Fixture FixtureList
        {
            get { return Fixtures.Count > 0 ? Fixtures[0] : null; }
        }

        /// <summary>
        /// The list is rebuilt from the world's current contacts on each read, and its edges lack
        /// the Other and Prev links that Box2D's edges carry.
        /// </summary>
        public b2ContactEdge ContactList
        {
            get { return World.EdgesOf(this); }
        }

        public b2Fixture CreateFixture(b2FixtureDef def)
        {
            var fixture = new b2Fixture(this, def, World.NextFixtureId());
            // Fixtures are appended, so FixtureList gives the oldest first; Box2D puts each new
            // fixture at the head of the list.
            if (Fixtures.Count > 0)
            {
                Fixtures[Fixtures.Count - 1].next = fixture;
            }
            Fixtures.Add(fixture);
            ResetMass();
            return fixture;
        }

        // A new type ends the body's contacts; the next step begins again those that still overlap.
        public void SetType(b2BodyType type)
        {
            if (type == Type)
            {
                return;
            }
            Type = type;
            if (type == b2BodyType.b2_staticBody)
            {
                Velocity = Vector2.Zero;
                Spin = 0;
            }
            ResetMass();
            World.EndContactsOf(this);
        }

        public void ApplyLinearImpulse(b2Vec2 impulse, b2Vec2 point)
        {
            if (Type != b2BodyType.b2_dynamicBody)
            {
                return;
            }
            Velocity += impulse.V * InverseMass;
            Spin += InverseInertia * Xf.Cross(point.V - Center, impulse.V);
        }

        public void SetTransform(b2Vec2 position, float angle)
        {
            Origin = position.V;
            Rotation = angle;
        }

        /// <summary>
        /// Box2D's mass data also holds the local centre and the rotational inertia; only the mass
        /// is filled in here.
        /// </summary>
        public b2MassData GetMassData()
        {
            return new b2MassData { mass = Mass };
        }

        internal Xf Transform
        {
            get { return new Xf(Origin, Rotation); }
        }

        internal Vector2 Center
        {
            get { return Transform.Apply(LocalCenter); }
        }

        internal float InverseMass
        {
            get
            {
                if (Type != b2BodyType.b2_dynamicBody)
                {
                    return 0;
                }
                return Mass > 0 ? 1 / Mass : 1;
            }
        }

        internal float InverseInertia
        {
            get { return Type == b2BodyType.b2_dynamicBody && Inertia > 0 ? 1 / Inertia : 0; }
        }

        // Moves the centre of mass, keeping the angle.
        internal void MoveCenter(Vector2 delta)
        {
            Origin += delta;
        }

        // Turns about the centre of mass.
        internal void Turn(float by)
        {
            var center = Center;
            Rotation += by;
            Origin = center - new Xf(Vector2.Zero, Rotation).Rot(LocalCenter);
        }

        // Mass is density times area over the solid fixtures; a dynamic body with none weighs 1.
        private void ResetMass()
        {
            Mass = 0;
            Inertia = 0;
            LocalCenter = Vector2.Zero;
            if (Type != b2BodyType.b2_dynamicBody)
            {
                return;
            }
            var weighted = Vector2.Zero;
            foreach (var f in Fixtures)
            {
                if (!f.IsSensor && f.Density > 0)
                {
                    float m = f.Density * f.Shape.Area;
                    Mass += m;
                    weighted += f.Shape.Center * m;
                }
            }
            if (Mass <= 0)
            {
                Mass = 1;
                return;
            }
            LocalCenter = weighted / Mass;
            foreach (var f in Fixtures)
            {
                if (!f.IsSensor && f.Density > 0)
                {
                    float m = f.Density * f.Shape.Area;
                    Inertia += f.Density * f.Shape.PolarMoment + m * Vector2.DistanceSquared(f.Shape.Center, LocalCenter);
                }
            }
        }
    }
}
