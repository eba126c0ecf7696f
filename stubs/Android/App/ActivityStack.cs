// Stand-in for the device's activity manager (not an Android name): the back stack and the lifecycle calls, run on the caller's thread.
using System;
using System.Collections.Generic;
using Android.Content;

namespace Android.App
{
    /// <summary>
    /// Host side of the device. A start or finish asked for inside a callback runs once that
    /// callback has returned, as Android's main loop would run it.
    /// </summary>
    public static class ActivityStack
    {
        private static readonly List<Activity> stack = new List<Activity>();
        private static readonly Queue<Action> pending = new Queue<Action>();
        private static int depth;

        public static Activity Top
        {
            get { return stack.Count == 0 ? null : stack[stack.Count - 1]; }
        }

        public static IReadOnlyList<Activity> Activities
        {
            get { return stack.AsReadOnly(); }
        }

        public static Activity Launch(Type activityType)
        {
            Activity activity = Create(activityType);
            Dispatch(() => Push(activity));
            return activity;
        }

        public static void Background()
        {
            // Only the top activity is stopped. Lower ones were only paused by Push, whereas
            // Android stops an activity that a full-screen one covers.
            Dispatch(() => { if (Top != null) Stop(Top); });
        }

        public static void Foreground()
        {
            Dispatch(() => { if (Top != null) Resume(Top); });
        }

        public static void Back()
        {
            Dispatch(() => { if (Top != null) Top.OnBackPressed(); });
        }

        public static void LowMemory()
        {
            Dispatch(() => { foreach (Activity activity in stack.ToArray()) activity.OnLowMemory(); });
        }

        /// <summary>Runs a device callback now; what it asks of the stack runs after it.</summary>
        internal static void Dispatch(Action callback)
        {
            depth++;
            try
            {
                callback();
            }
            finally
            {
                depth--;
            }
            if (depth == 0 && pending.Count > 0)
            {
                Dispatch(pending.Dequeue());
            }
        }

        internal static void Post(Action step)
        {
            if (depth > 0)
                pending.Enqueue(step);
            else
                Dispatch(step);
        }

        internal static void Start(Intent intent, Activity caller, int requestCode)
        {
            if (intent.Component == null)
                throw new InvalidOperationException("The intent names no activity class.");
            Post(() =>
            {
                // A reordered activity receives no new intent here. Android hands that intent to
                // OnNewIntent.
                Activity running = (intent.Flags & ActivityFlags.ReorderToFront) != 0
                    ? stack.FindLast(a => a.GetType() == intent.Component) : null;
                if (running != null)
                {
                    BringToFront(running);
                    return;
                }
                Activity activity = Create(intent.Component);
                activity.LaunchIntent = intent;
                activity.Caller = caller;
                activity.RequestCode = requestCode;
                Push(activity);
            });
        }

        internal static void Open(Activity activity)
        {
            Post(() => Push(activity));
        }

        internal static void FinishNow(Activity activity)
        {
            if (!stack.Contains(activity))
                return;
            bool wasTop = Top == activity;
            Pause(activity);
            stack.Remove(activity);
            Activity caller = activity.Caller;
            if (caller != null && activity.RequestCode >= 0 && caller.State != ActivityState.Destroyed)
                caller.OnActivityResult(activity.RequestCode, activity.ResultCode, activity.ResultData);
            if (wasTop && Top != null)
                Resume(Top);
            Stop(activity);
            activity.OnDestroy();
            activity.State = ActivityState.Destroyed;
        }

        private static Activity Create(Type activityType)
        {
            if (!typeof(Activity).IsAssignableFrom(activityType))
                throw new ArgumentException(activityType + " is not an activity.");
            return (Activity)Activator.CreateInstance(activityType, true);
        }

        private static void Push(Activity activity)
        {
            if (Top != null)
                Pause(Top);
            stack.Add(activity);
            activity.State = ActivityState.Created;
            // The saved state is always null, so nothing is restored, unlike an Android activity
            // that is recreated after being killed.
            activity.OnCreate(null);
            if (Top == activity && !activity.Finishing)
                Resume(activity);
        }

        private static void BringToFront(Activity activity)
        {
            if (Top == activity)
                return;
            Pause(Top);
            stack.Remove(activity);
            stack.Add(activity);
            Resume(activity);
        }

        private static void Resume(Activity activity)
        {
            if (activity.State == ActivityState.Created || activity.State == ActivityState.Stopped)
            {
                activity.OnStart();
                activity.State = ActivityState.Started;
            }
            if (activity.State == ActivityState.Started || activity.State == ActivityState.Paused)
            {
                activity.OnResume();
                activity.State = ActivityState.Resumed;
            }
        }

        private static void Pause(Activity activity)
        {
            if (activity.State == ActivityState.Resumed)
            {
                activity.OnPause();
                activity.State = ActivityState.Paused;
            }
        }

        private static void Stop(Activity activity)
        {
            Pause(activity);
            if (activity.State == ActivityState.Started || activity.State == ActivityState.Paused)
            {
                activity.OnStop();
                activity.State = ActivityState.Stopped;
            }
        }
    }
}
