// Stand-in for Box2D's b2World: a small world of its own (gravity, velocities, push-out collisions, contact reports), not a port of Box2D.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Numerics;
using Box2D.Collision;
using Box2D.Common;
using Box2D.Dynamics.Contacts;

namespace Box2D.Dynamics
{
    public class b2World
    {
        private const float Slop = 0.005f;
        private const float BounceSpeed = 1f;
        private const float MaxMovePerSubstep = 0.25f;

        private readonly Vector2 gravity;
        private readonly List<b2Body> bodies = new List<b2Body>();
        private readonly Dictionary<long, b2Contact> contacts = new Dictionary<long, b2Contact>();
        private readonly Queue<KeyValuePair<b2Contact, bool>> reports = new Queue<KeyValuePair<b2Contact, bool>>();
        private b2Body first, last;
        private b2ContactListener listener;
        private bool reporting;
        private int fixtureIds, bodyOrder;

        public b2World(b2Vec2 gravity)
        {
            this.gravity = gravity.V;
            AllowSleep = true;
        }

        // Nothing sleeps in this world; the flag is kept only to be set.
        public bool AllowSleep { get; set; }

        // Fast bodies are always moved in short substeps, so the flag changes nothing.
        public void SetContinuousPhysics(bool flag)
        {
        }

        /// <summary>
        /// Only BeginContact and EndContact are ever called here; Box2D also calls PreSolve and
        /// PostSolve for touching contacts during each step.
        /// </summary>
        public void SetContactListener(b2ContactListener listener)
        {
            this.listener = listener;
        }

        public b2Body BodyList
        {
            get { return first; }
        }

        public b2Body CreateBody(b2BodyDef def)
        {
            var body = new b2Body(this, def, bodyOrder++);
            // Bodies are appended, so BodyList yields the oldest first; Box2D puts each new body
            // at the head of the list.
            body.prev = last;
            if (last != null)
            {
                last.next = body;
            }
            else
            {
                first = body;
            }
            last = body;
            bodies.Add(body);
            return body;
        }

        // Ends the body's contacts and takes it out of the world. The body keeps its Next, so a walk of
        // BodyList that is standing on it can go on.
        public void DestroyBody(b2Body body)
        {
            // Box2D frees a destroyed body and refuses the call while the world is locked; here
            // the body stays readable and listener callbacks may destroy bodies.
            if (body == null || body.Destroyed || body.World != this)
            {
                return;
            }
            body.Destroyed = true;
            if (body.prev != null)
            {
                body.prev.next = body.next;
            }
            else
            {
                first = body.next;
            }
            if (body.next != null)
            {
                body.next.prev = body.prev;
            }
            else
            {
                last = body.prev;
            }
            bodies.Remove(body);
            EndContactsOf(body);
        }

        // dt of 0 moves nothing; the contacts are brought up to date either way.
        public void Step(float dt, int velocityIterations, int positionIterations)
        {
            if (dt > 0)
            {
                float reach = 0;
                foreach (var b in bodies)
                {
                    if (b.Type != b2BodyType.b2_staticBody)
                    {
                        reach = Math.Max(reach, (b.Velocity.Length() + gravity.Length() * Math.Abs(b.GravityScale) * dt) * dt);
                    }
                }
                // Box2D takes one step and catches fast bodies by time of impact; here the step
                // splits to keep each substep's move near 0.25, with at most 8 substeps. At speed
                // 20, gravity 10 and dt 1/60, reach is (20 + 10/60)/60 ≈ 0.336, which gives 2
                // substeps.
                int substeps = Math.Clamp((int)Math.Ceiling(reach / MaxMovePerSubstep), 1, 8);
                for (int i = 0; i < substeps; i++)
                {
                    // Box2D uses the iteration counts as given; here they are clamped to 1 to 10
                    // and 1 to 3.
                    Substep(dt / substeps, Math.Clamp(velocityIterations, 1, 10), Math.Clamp(positionIterations, 1, 3));
                }
            }
            // Contacts are found after the move, whereas Box2D finds them at the start of Step,
            // before it moves the bodies.
            UpdateContacts();
        }

        internal int NextFixtureId()
        {
            return fixtureIds++;
        }

        internal b2ContactEdge EdgesOf(b2Body body)
        {
            b2ContactEdge head = null, tail = null;
            foreach (var c in contacts.Values)
            {
                if (c.FixtureA.Body == body || c.FixtureB.Body == body)
                {
                    var edge = new b2ContactEdge { Contact = c };
                    if (tail == null)
                    {
                        head = edge;
                    }
                    else
                    {
                        tail.Next = edge;
                    }
                    tail = edge;
                }
            }
            return head;
        }

        internal void EndContactsOf(b2Body body)
        {
            foreach (var c in contacts.Values.ToList())
            {
                if (c.FixtureA.Body == body || c.FixtureB.Body == body)
                {
                    End(c);
                }
            }
            Report();
        }

        private void End(b2Contact contact)
        {
            contact.Alive = false;
            contacts.Remove(contact.Key);
            if (contact.Begun)
            {
                reports.Enqueue(new KeyValuePair<b2Contact, bool>(contact, false));
            }
        }

        // Tells the listener, in order, what has begun and ended. Changes made by the listener queue
        // further reports, which this same loop delivers once the current call returns.
        private void Report()
        {
            // Box2D locks the world while Step sends these reports; here a listener may change the
            // world, and the reports that follow wait in the queue.
            if (reporting)
            {
                return;
            }
            reporting = true;
            try
            {
                while (reports.Count > 0)
                {
                    var report = reports.Dequeue();
                    var contact = report.Key;
                    if (report.Value)
                    {
                        if (!contact.Alive || contact.Begun)
                        {
                            continue;
                        }
                        contact.Begun = true;
                        if (listener != null)
                        {
                            listener.BeginContact(contact);
                        }
                    }
                    else if (listener != null)
                    {
                        listener.EndContact(contact);
                    }
                }
            }
            finally
            {
                reporting = false;
            }
        }

        private void UpdateContacts()
        {
            var now = new Dictionary<long, KeyValuePair<b2Fixture, b2Fixture>>();
            foreach (var pair in Candidates(false))
            {
                Vector2 normal, point;
                float depth;
                if (Overlap.Test(pair.Key.Shape, pair.Key.Body.Transform, pair.Value.Shape, pair.Value.Body.Transform, out normal, out depth, out point))
                {
                    now[Key(pair.Key, pair.Value)] = pair;
                }
            }
            foreach (var c in contacts.Values.ToList())
            {
                if (!now.ContainsKey(c.Key))
                {
                    End(c);
                }
            }
            foreach (var entry in now)
            {
                if (!contacts.ContainsKey(entry.Key))
                {
                    var contact = new b2Contact(entry.Value.Key, entry.Value.Value, entry.Key);
                    contacts.Add(entry.Key, contact);
                    reports.Enqueue(new KeyValuePair<b2Contact, bool>(contact, true));
                }
            }
            Report();
        }

        private static long Key(b2Fixture a, b2Fixture b)
        {
            return ((long)Math.Min(a.Id, b.Id) << 32) | (uint)Math.Max(a.Id, b.Id);
        }

        // Fixture pairs whose bounds overlap and whose filters accept each other, with the first one on a
        // dynamic body. solid keeps only pairs that collide: no sensors and no chains.
        private List<KeyValuePair<b2Fixture, b2Fixture>> Candidates(bool solid)
        {
            var pairs = new List<KeyValuePair<b2Fixture, b2Fixture>>();
            int count = bodies.Count;
            var lower = new Vector2[count];
            var upper = new Vector2[count];
            for (int i = 0; i < count; i++)
            {
                lower[i] = new Vector2(float.MaxValue);
                upper[i] = new Vector2(float.MinValue);
                foreach (var f in bodies[i].Fixtures)
                {
                    Vector2 lo, hi;
                    f.Bounds(out lo, out hi);
                    lower[i] = Vector2.Min(lower[i], lo);
                    upper[i] = Vector2.Max(upper[i], hi);
                }
            }
            for (int i = 0; i < count; i++)
            {
                var a = bodies[i];
                if (a.Type != b2BodyType.b2_dynamicBody)
                {
                    continue;
                }
                for (int j = 0; j < count; j++)
                {
                    var b = bodies[j];
                    if (j == i || (b.Type == b2BodyType.b2_dynamicBody && j < i) || !Overlap.Bounds(lower[i], upper[i], lower[j], upper[j]))
                    {
                        continue;
                    }
                    foreach (var fa in a.Fixtures)
                    {
                        foreach (var fb in b.Fixtures)
                        {
                            // Chains never enter solid pairs, so nothing collides with them, while
                            // Box2D collides a chain like a row of edges.
                            if (solid && (fa.IsSensor || fb.IsSensor || fa.Shape is Collision.Shapes.b2ChainShape || fb.Shape is Collision.Shapes.b2ChainShape))
                            {
                                continue;
                            }
                            if (fa.Accepts(fb))
                            {
                                pairs.Add(new KeyValuePair<b2Fixture, b2Fixture>(fa, fb));
                            }
                        }
                    }
                }
            }
            return pairs;
        }

        private void Substep(float h, int velocityIterations, int positionIterations)
        {
            foreach (var b in bodies)
            {
                if (b.Type == b2BodyType.b2_dynamicBody)
                {
                    b.Velocity += gravity * b.GravityScale * h;
                }
            }
            var touches = new List<Touch>();
            foreach (var pair in Candidates(true))
            {
                var touch = Touch.Make(pair.Key, pair.Value);
                if (touch != null)
                {
                    touches.Add(touch);
                }
            }
            for (int i = 0; i < velocityIterations; i++)
            {
                foreach (var t in touches)
                {
                    t.Solve();
                }
            }
            foreach (var b in bodies)
            {
                if (b.Type != b2BodyType.b2_staticBody)
                {
                    b.MoveCenter(b.Velocity * h);
                    if (b.Spin != 0)
                    {
                        b.Turn(b.Spin * h);
                    }
                }
            }
            var pairs = Candidates(true);
            for (int i = 0; i < positionIterations; i++)
            {
                foreach (var pair in pairs)
                {
                    PushApart(pair.Key, pair.Value);
                }
            }
        }

        /// <summary>
        /// Box2D corrects only part of the overlap in each iteration, with a cap, and turns the
        /// bodies; here each pass removes all overlap beyond Slop by moving centres only.
        /// </summary>
        private static void PushApart(b2Fixture fa, b2Fixture fb)
        {
            b2Body a = fa.Body, b = fb.Body;
            Vector2 normal, point;
            float depth;
            if (!Overlap.Test(fa.Shape, a.Transform, fb.Shape, b.Transform, out normal, out depth, out point) || depth <= Slop)
            {
                return;
            }
            float wa = a.InverseMass, wb = b.InverseMass;
            var push = normal * (depth - Slop) / (wa + wb);
            a.MoveCenter(push * wa);
            b.MoveCenter(-push * wb);
        }

        // One point where a dynamic body meets a solid fixture: stops the approach along the normal,
        // with a small bounce for fast hits, and rubs along the surface within the friction limit.
        private class Touch
        {
            private b2Body a, b;
            private Vector2 normal, ra, rb;
            private float normalMass, tangentMass, friction, target, normalImpulse, tangentImpulse;

            /// <summary>
            /// Box2D keeps up to two points per contact and warm-starts them from the last step; a
            /// touch here has one point and starts from zero impulse in every substep.
            /// </summary>
            public static Touch Make(b2Fixture fa, b2Fixture fb)
            {
                Vector2 normal, point;
                float depth;
                if (!Overlap.Test(fa.Shape, fa.Body.Transform, fb.Shape, fb.Body.Transform, out normal, out depth, out point))
                {
                    return null;
                }
                var t = new Touch { a = fa.Body, b = fb.Body, normal = normal };
                t.ra = point - t.a.Center;
                t.rb = point - t.b.Center;
                t.normalMass = t.Mass(normal);
                t.tangentMass = t.Mass(new Vector2(-normal.Y, normal.X));
                if (t.normalMass <= 0)
                {
                    return null;
                }
                t.friction = (float)Math.Sqrt(Math.Max(fa.Friction, 0) * Math.Max(fb.Friction, 0));
                float approach = Vector2.Dot(t.Relative(), normal);
                t.target = approach < -BounceSpeed ? -approach * Math.Max(fa.Restitution, fb.Restitution) : 0;
                return t;
            }

            private float Mass(Vector2 axis)
            {
                float ca = Xf.Cross(ra, axis), cb = Xf.Cross(rb, axis);
                float k = a.InverseMass + b.InverseMass + a.InverseInertia * ca * ca + b.InverseInertia * cb * cb;
                return k > 0 ? 1 / k : 0;
            }

            private Vector2 Relative()
            {
                return a.Velocity + Xf.Cross(a.Spin, ra) - b.Velocity - Xf.Cross(b.Spin, rb);
            }

            private void Apply(Vector2 impulse)
            {
                a.Velocity += impulse * a.InverseMass;
                a.Spin += a.InverseInertia * Xf.Cross(ra, impulse);
                b.Velocity -= impulse * b.InverseMass;
                b.Spin -= b.InverseInertia * Xf.Cross(rb, impulse);
            }

            public void Solve()
            {
                float vn = Vector2.Dot(Relative(), normal);
                float total = Math.Max(normalImpulse + (target - vn) * normalMass, 0);
                Apply(normal * (total - normalImpulse));
                normalImpulse = total;

                var tangent = new Vector2(-normal.Y, normal.X);
                float vt = Vector2.Dot(Relative(), tangent);
                float limit = friction * normalImpulse;
                float rub = Math.Clamp(tangentImpulse - vt * tangentMass, -limit, limit);
                Apply(tangent * (rub - tangentImpulse));
                tangentImpulse = rub;
            }
        }
    }
}
