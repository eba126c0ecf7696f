// Stand-in for Cocos2D-XNA's actions and scheduler: actions and timers run frame by frame on running, unpaused nodes.
using System;
using System.Collections.Generic;

namespace Cocos2D
{
    public class CCAction
    {
        protected CCNode m_pTarget;

        internal virtual void StartWithTarget(CCNode target)
        {
            m_pTarget = target;
        }

        public virtual void Stop()
        {
            m_pTarget = null;
        }

        public virtual void Step(float dt)
        {
        }

        internal virtual bool IsDone
        {
            get { return true; }
        }
    }

    /// <summary>An action over a duration: Update gets the fraction of it that has passed.</summary>
    public class CCFiniteTimeAction : CCAction
    {
        internal readonly float Duration;
        internal float Elapsed;
        private bool stepped;

        internal CCFiniteTimeAction(float duration)
        {
            Duration = duration;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            Elapsed = 0;
            stepped = false;
        }

        public override void Step(float dt)
        {
            stepped = true;
            // The first step already adds its dt to Elapsed, so a 0.5 s action stepped at 1/60 s
            // shows t = 1/30 on its first frame. The engine's interval actions treat the first
            // step as zero elapsed time, so they start at t = 0.
            Elapsed += dt;
            Update(Duration > 0 ? Math.Min(1f, Elapsed / Duration) : 1f);
        }

        internal virtual void Update(float t)
        {
        }

        internal override bool IsDone
        {
            get { return stepped && Elapsed >= Duration; }
        }
    }

    public class CCSequence : CCFiniteTimeAction
    {
        private readonly CCFiniteTimeAction[] actions;
        private int index;

        public CCSequence(params CCFiniteTimeAction[] actions) : base(TotalDuration(actions))
        {
            this.actions = actions;
        }

        private static float TotalDuration(CCFiniteTimeAction[] actions)
        {
            float total = 0;
            foreach (CCFiniteTimeAction a in actions)
            {
                total += a.Duration;
            }
            return total;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            index = 0;
            if (actions.Length > 0)
            {
                actions[0].StartWithTarget(target);
            }
        }

        /// <summary>Time left over when one action ends goes on to the next.</summary>
        public override void Step(float dt)
        {
            Elapsed += dt;
            while (index < actions.Length)
            {
                CCFiniteTimeAction current = actions[index];
                current.Step(dt);
                if (!current.IsDone)
                {
                    return;
                }
                dt = current.Elapsed - current.Duration;
                current.Stop();
                index++;
                if (m_pTarget == null)
                {
                    return;
                }
                if (index < actions.Length)
                {
                    actions[index].StartWithTarget(m_pTarget);
                }
            }
        }

        internal override bool IsDone
        {
            get { return index >= actions.Length; }
        }
    }

    public class CCMoveTo : CCFiniteTimeAction
    {
        private readonly CCPoint end;
        private CCPoint start;

        public CCMoveTo(float duration, CCPoint position) : base(duration)
        {
            end = position;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            start = target.Position;
        }

        internal override void Update(float t)
        {
            m_pTarget.Position = new CCPoint(start.X + (end.X - start.X) * t, start.Y + (end.Y - start.Y) * t);
        }
    }

    public class CCScaleTo : CCFiniteTimeAction
    {
        private readonly float end;
        private float startX, startY;

        public CCScaleTo(float duration, float scale) : base(duration)
        {
            end = scale;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            startX = target.ScaleX;
            startY = target.ScaleY;
        }

        internal override void Update(float t)
        {
            m_pTarget.ScaleX = startX + (end - startX) * t;
            m_pTarget.ScaleY = startY + (end - startY) * t;
        }
    }

    public class CCFadeTo : CCFiniteTimeAction
    {
        private readonly byte end;
        private byte start;

        public CCFadeTo(float duration, byte opacity) : base(duration)
        {
            end = opacity;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            start = target.Opacity;
        }

        internal override void Update(float t)
        {
            m_pTarget.Opacity = (byte)Math.Round(start + (end - start) * t);
        }
    }

    public class CCRotateBy : CCFiniteTimeAction
    {
        private readonly float delta;
        private float start;

        public CCRotateBy(float duration, float deltaAngle) : base(duration)
        {
            delta = deltaAngle;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            start = target.Rotation;
        }

        internal override void Update(float t)
        {
            m_pTarget.Rotation = start + delta * t;
        }
    }

    public class CCCallFuncN : CCFiniteTimeAction
    {
        private readonly Action<CCNode> selector;

        public CCCallFuncN(Action<CCNode> selector) : base(0)
        {
            this.selector = selector;
        }

        internal override void Update(float t)
        {
            if (selector != null)
            {
                selector(m_pTarget);
            }
        }
    }

    public class CCRepeatForever : CCAction
    {
        private readonly CCFiniteTimeAction inner;

        public CCRepeatForever(CCFiniteTimeAction action)
        {
            inner = action;
        }

        internal override void StartWithTarget(CCNode target)
        {
            base.StartWithTarget(target);
            inner.StartWithTarget(target);
        }

        public override void Step(float dt)
        {
            inner.Step(dt);
            if (inner.IsDone && m_pTarget != null)
            {
                float over = inner.Elapsed - inner.Duration;
                inner.StartWithTarget(m_pTarget);
                if (over > 0)
                {
                    inner.Step(over);
                }
            }
        }

        internal override bool IsDone
        {
            get { return false; }
        }
    }

    /// <summary>
    /// Moves the node running it so that the followed node (its child) stays in the middle of the
    /// screen, without showing anything outside the boundary rect.
    /// </summary>
    public class CCFollow : CCAction
    {
        protected CCNode m_pobFollowedNode;
        protected CCPoint m_obFullScreenSize;
        protected CCPoint m_obHalfScreenSize;
        protected float m_fLeftBoundary;
        protected float m_fRightBoundary;
        protected float m_fTopBoundary;
        protected float m_fBottomBoundary;
        protected bool m_bBoundaryFullyCovered;

        public CCFollow(CCNode followedNode, CCRect rect)
        {
            m_pobFollowedNode = followedNode;
            CCSize win = CCDirector.SharedDirector.WinSize;
            m_obFullScreenSize = new CCPoint(win.Width, win.Height);
            m_obHalfScreenSize = m_obFullScreenSize * 0.5f;
            m_fLeftBoundary = m_obFullScreenSize.X - (rect.Origin.X + rect.Size.Width);
            m_fRightBoundary = -rect.Origin.X;
            m_fTopBoundary = -rect.Origin.Y;
            m_fBottomBoundary = m_obFullScreenSize.Y - (rect.Origin.Y + rect.Size.Height);
            // A rect smaller than the screen is centred.
            if (m_fRightBoundary < m_fLeftBoundary)
            {
                m_fRightBoundary = m_fLeftBoundary = (m_fLeftBoundary + m_fRightBoundary) / 2;
            }
            if (m_fTopBoundary < m_fBottomBoundary)
            {
                m_fTopBoundary = m_fBottomBoundary = (m_fTopBoundary + m_fBottomBoundary) / 2;
            }
            m_bBoundaryFullyCovered = m_fTopBoundary == m_fBottomBoundary && m_fLeftBoundary == m_fRightBoundary;
        }

        public override void Step(float dt)
        {
            CCPoint p = m_obHalfScreenSize - m_pobFollowedNode.Position;
            m_pTarget.Position = new CCPoint(Math.Min(Math.Max(p.X, m_fLeftBoundary), m_fRightBoundary),
                                             Math.Min(Math.Max(p.Y, m_fBottomBoundary), m_fTopBoundary));
        }

        internal override bool IsDone
        {
            get { return m_pTarget == null || !m_pTarget.IsRunning; }
        }
    }

    /// <summary>The timers and running actions of all nodes; the director ticks them each frame.</summary>
    internal static class CCScheduler
    {
        private sealed class Timer
        {
            public CCNode Target;
            public Action<float> Selector;
            public float Interval, Elapsed;
            public bool Once, Dead;
        }

        private sealed class RunningAction
        {
            public CCNode Target;
            public CCAction Action;
            public bool Dead;
        }

        private static readonly List<Timer> timers = new List<Timer>();
        private static readonly List<RunningAction> actions = new List<RunningAction>();

        /// <summary>A selector already scheduled on the node keeps its timer and takes the new interval.</summary>
        public static void Schedule(CCNode target, Action<float> selector, float interval, bool once)
        {
            Timer t = timers.Find(x => !x.Dead && x.Target == target && x.Selector.Equals(selector));
            if (t == null)
            {
                t = new Timer { Target = target, Selector = selector };
                timers.Add(t);
            }
            t.Interval = interval;
            t.Once = once;
        }

        public static void Unschedule(CCNode target, Action<float> selector)
        {
            RemoveTimers(x => x.Target == target && x.Selector.Equals(selector));
        }

        public static void UnscheduleAll(CCNode target)
        {
            RemoveTimers(x => x.Target == target);
        }

        private static void RemoveTimers(Predicate<Timer> match)
        {
            foreach (Timer t in timers.FindAll(match))
            {
                t.Dead = true;
            }
            timers.RemoveAll(match);
        }

        public static void RunAction(CCNode target, CCAction action)
        {
            action.StartWithTarget(target);
            actions.Add(new RunningAction { Target = target, Action = action });
        }

        public static void StopAllActions(CCNode target)
        {
            foreach (RunningAction r in actions.FindAll(x => x.Target == target))
            {
                r.Dead = true;
                actions.Remove(r);
                r.Action.Stop();
            }
        }

        public static void Tick(float dt)
        {
            foreach (RunningAction r in actions.ToArray())
            {
                if (r.Dead || !r.Target.CanTick)
                {
                    continue;
                }
                if (!r.Action.IsDone)
                {
                    r.Action.Step(dt);
                }
                if (r.Action.IsDone && !r.Dead)
                {
                    r.Dead = true;
                    actions.Remove(r);
                    r.Action.Stop();
                }
            }
            foreach (Timer t in timers.ToArray())
            {
                if (t.Dead || !t.Target.CanTick)
                {
                    continue;
                }
                t.Elapsed += dt;
                if (t.Once)
                {
                    if (t.Elapsed >= t.Interval)
                    {
                        t.Dead = true;
                        timers.Remove(t);
                        t.Selector(t.Elapsed);
                    }
                }
                else if (t.Interval <= 0)
                {
                    t.Selector(dt);
                }
                else if (t.Elapsed >= t.Interval)
                {
                    t.Elapsed -= t.Interval;
                    t.Selector(t.Interval);
                }
            }
        }
    }
}
