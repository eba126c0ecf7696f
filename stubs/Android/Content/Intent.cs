// Stand-in for Xamarin.Android's Intent: which activity to start, with what flags and extras.
using System;
using System.Collections.Generic;

namespace Android.Content
{
    public class Intent
    {
        internal Type Component { get; private set; }
        internal ActivityFlags Flags { get; private set; }
        internal Dictionary<string, string> Extras { get; } = new Dictionary<string, string>();

        /// <summary>
        /// The context is ignored here. Android takes its package name for the component.
        /// </summary>
        public Intent SetClass(Context packageContext, Type cls)
        {
            Component = cls;
            return this;
        }

        public Intent SetFlags(ActivityFlags flags)
        {
            Flags = flags;
            return this;
        }
    }

    [Flags]
    public enum ActivityFlags
    {
        ReorderToFront = 1
    }
}
