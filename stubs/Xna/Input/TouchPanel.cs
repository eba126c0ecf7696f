// Stand-in for MonoGame's TouchPanel: the touches the device reports, handed out once each.
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Xna.Framework.Input.Touch
{
    public enum TouchLocationState
    {
        Invalid,
        Moved,
        Pressed,
        Released
    }

    public struct TouchLocation
    {
        public TouchLocation(int id, TouchLocationState state, Vector2 position)
        {
            Id = id;
            State = state;
            Position = position;
        }

        public int Id { get; private set; }

        /// <summary>Screen pixels, origin top-left.</summary>
        public Vector2 Position { get; private set; }

        public TouchLocationState State { get; private set; }
    }

    public struct TouchCollection : IEnumerable<TouchLocation>
    {
        private readonly TouchLocation[] touches;

        public TouchCollection(TouchLocation[] touches)
        {
            this.touches = touches;
        }

        public int Count
        {
            get { return touches == null ? 0 : touches.Length; }
        }

        public TouchLocation this[int index]
        {
            get { return touches[index]; }
        }

        public IEnumerator<TouchLocation> GetEnumerator()
        {
            return ((IEnumerable<TouchLocation>)(touches ?? new TouchLocation[0])).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public static class TouchPanel
    {
        private static readonly List<TouchLocation> events = new List<TouchLocation>();

        /// <summary>The touches added since the last call, in order.</summary>
        public static TouchCollection GetState()
        {
            // Each event is handed out once, so a finger held still is not reported again;
            // MonoGame repeats a held touch as Moved in each state.
            var state = new TouchCollection(events.ToArray());
            events.Clear();
            return state;
        }

        /// <summary>Device side: a finger went down, moved or lifted.</summary>
        public static void AddEvent(int id, TouchLocationState state, Vector2 position)
        {
            events.Add(new TouchLocation(id, state, position));
        }
    }
}
