// Stand-in for Cocos2D-XNA's CCNode (no renderer): the node tree, transforms, schedules and actions.
using System;
using System.Collections.Generic;

namespace Cocos2D
{
    public class CCNode
    {
        internal readonly List<CCNode> children = new List<CCNode>();
        private bool hadChild;
        private CCSize contentSize;
        private float skewX, skewY;
        private int zOrder;
        private bool transitionFinished;
        internal bool IgnoreAnchorPointForPosition;
        internal bool SchedulerPaused;

        public CCNode()
        {
            Tag = -1;
            ScaleX = ScaleY = 1;
            Visible = true;
            Opacity = 255;
            Color = new CCColor3B(255, 255, 255);
        }

        #region Properties
        public CCNode Parent { get; private set; }
        /// <summary>Null until the node gets its first child, as on the engine.</summary>
        public List<CCNode> Children { get { return hadChild ? children : null; } }
        public int ChildrenCount { get { return children.Count; } }
        public bool IsRunning { get; private set; }
        public int Tag { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public byte Opacity { get; set; }
        public CCColor3B Color { get; set; }

        public CCPoint Position { get; set; }
        public float PositionX { get { return Position.X; } set { Position = new CCPoint(value, Position.Y); } }
        public float PositionY { get { return Position.Y; } set { Position = new CCPoint(Position.X, value); } }
        public CCPoint AnchorPoint { get; set; }
        public virtual CCSize ContentSize { get { return contentSize; } set { contentSize = value; } }
        public float ScaleX { get; set; }
        public float ScaleY { get; set; }
        public float Scale { get { return ScaleX; } set { ScaleX = ScaleY = value; } }
        public float Rotation { get; set; }
        public virtual float SkewX { get { return skewX; } set { skewX = value; } }
        public virtual float SkewY { get { return skewY; } set { skewY = value; } }

        /// <summary>Setting it on a child re-sorts the child among its siblings.</summary>
        public int ZOrder
        {
            get { return zOrder; }
            set
            {
                zOrder = value;
                if (Parent != null)
                {
                    Parent.children.Remove(this);
                    Parent.InsertSorted(this);
                }
            }
        }

        public void SetPosition(float x, float y)
        {
            Position = new CCPoint(x, y);
        }

        public CCRect WorldBoundingBox
        {
            get { return TransformRect(NodeToWorld()); }
        }
        #endregion

        #region Tree
        public void AddChild(CCNode child)
        {
            AddChild(child, child.zOrder);
        }

        public void AddChild(CCNode child, int zOrder)
        {
            if (child.Parent != null)
            {
                child.Parent.RemoveChild(child, false);
            }
            child.zOrder = zOrder;
            child.Parent = this;
            InsertSorted(child);
            if (IsRunning)
            {
                child.OnEnter();
                if (transitionFinished)
                {
                    child.OnEnterTransitionDidFinish();
                }
            }
        }

        /// <summary>Keeps children sorted by z order; a child goes after its equals.</summary>
        private void InsertSorted(CCNode child)
        {
            int i = children.Count;
            while (i > 0 && children[i - 1].zOrder > child.zOrder)
            {
                i--;
            }
            children.Insert(i, child);
            hadChild = true;
        }

        public void RemoveChild(CCNode child)
        {
            RemoveChild(child, true);
        }

        public void RemoveChild(CCNode child, bool cleanup)
        {
            if (child == null || child.Parent != this)
            {
                return;
            }
            if (child.IsRunning)
            {
                child.OnExitTransitionDidStart();
                child.OnExit();
            }
            if (cleanup)
            {
                child.Cleanup();
            }
            children.Remove(child);
            child.Parent = null;
        }

        public void RemoveFromParent()
        {
            RemoveFromParentAndCleanup(true);
        }

        public void RemoveFromParentAndCleanup(bool cleanup)
        {
            if (Parent != null)
            {
                Parent.RemoveChild(this, cleanup);
            }
        }

        public void RemoveAllChildrenWithCleanup(bool cleanup)
        {
            foreach (CCNode child in children.ToArray())
            {
                RemoveChild(child, cleanup);
            }
        }

        /// <summary>Stops the actions and schedules of this node and of its descendants.</summary>
        internal void Cleanup()
        {
            StopAllActions();
            CCScheduler.UnscheduleAll(this);
            foreach (CCNode child in children.ToArray())
            {
                child.Cleanup();
            }
        }
        #endregion

        #region Lifecycle
        public virtual void OnEnter()
        {
            IsRunning = true;
            transitionFinished = false;
            SchedulerPaused = false;
            foreach (CCNode child in children.ToArray())
            {
                if (child.Parent == this && !child.IsRunning)
                {
                    child.OnEnter();
                }
            }
        }

        public virtual void OnEnterTransitionDidFinish()
        {
            transitionFinished = true;
            foreach (CCNode child in children.ToArray())
            {
                if (child.Parent == this && child.IsRunning)
                {
                    child.OnEnterTransitionDidFinish();
                }
            }
        }

        public virtual void OnExitTransitionDidStart()
        {
            foreach (CCNode child in children.ToArray())
            {
                if (child.Parent == this && child.IsRunning)
                {
                    child.OnExitTransitionDidStart();
                }
            }
        }

        public virtual void OnExit()
        {
            IsRunning = false;
            foreach (CCNode child in children.ToArray())
            {
                if (child.Parent == this && child.IsRunning)
                {
                    child.OnExit();
                }
            }
        }
        #endregion

        #region Schedules and actions
        /// <summary>Schedules and actions tick only while the node is running and not paused.</summary>
        internal bool CanTick
        {
            get { return IsRunning && !SchedulerPaused; }
        }

        public void Schedule(Action<float> selector)
        {
            CCScheduler.Schedule(this, selector, 0, false);
        }

        public void Schedule(Action<float> selector, float interval)
        {
            CCScheduler.Schedule(this, selector, interval, false);
        }

        public void ScheduleOnce(Action<float> selector, float delay)
        {
            CCScheduler.Schedule(this, selector, delay, true);
        }

        public void Unschedule(Action<float> selector)
        {
            CCScheduler.Unschedule(this, selector);
        }

        public void UnscheduleAllSelectors()
        {
            CCScheduler.UnscheduleAll(this);
        }

        public CCAction RunAction(CCAction action)
        {
            CCScheduler.RunAction(this, action);
            return action;
        }

        public void StopAllActions()
        {
            CCScheduler.StopAllActions(this);
        }

        /// <summary>
        /// In this stub it only sets the flag that CanTick reads, whereas the library pauses the
        /// node's targets in the scheduler and in the action manager.
        /// </summary>
        public void PauseSchedulerAndActions()
        {
            SchedulerPaused = true;
        }

        public void ResumeSchedulerAndActions()
        {
            SchedulerPaused = false;
        }
        #endregion

        #region Space conversions
        /// <summary>
        /// Parent space from node space: scale, skew and rotation (clockwise degrees) about the anchor
        /// point, which sits at Position (or, when the anchor is ignored for position, the node's origin does).
        /// </summary>
        internal Affine NodeToParent()
        {
            CCPoint anchor = new CCPoint(AnchorPoint.X * contentSize.Width, AnchorPoint.Y * contentSize.Height);
            double rad = -Rotation * Math.PI / 180;
            float c = (float)Math.Cos(rad), s = (float)Math.Sin(rad);
            float tx = (float)Math.Tan(skewX * Math.PI / 180), ty = (float)Math.Tan(skewY * Math.PI / 180);
            Affine m = new Affine
            {
                A = (c - s * ty) * ScaleX,
                B = (s + c * ty) * ScaleX,
                C = (c * tx - s) * ScaleY,
                D = (s * tx + c) * ScaleY
            };
            CCPoint origin = IgnoreAnchorPointForPosition ? new CCPoint(Position.X + anchor.X, Position.Y + anchor.Y) : Position;
            CCPoint turned = m.Apply(anchor);
            m.Tx = origin.X - turned.X;
            m.Ty = origin.Y - turned.Y;
            return m;
        }

        internal Affine NodeToWorld()
        {
            Affine m = NodeToParent();
            for (CCNode p = Parent; p != null; p = p.Parent)
            {
                m = p.NodeToParent().Then(m);
            }
            return m;
        }

        private CCRect TransformRect(Affine m)
        {
            CCSize size = ContentSize;
            CCPoint[] corners =
            {
                m.Apply(new CCPoint(0, 0)), m.Apply(new CCPoint(size.Width, 0)),
                m.Apply(new CCPoint(0, size.Height)), m.Apply(new CCPoint(size.Width, size.Height))
            };
            float minX = float.MaxValue, minY = float.MaxValue, maxX = float.MinValue, maxY = float.MinValue;
            foreach (CCPoint p in corners)
            {
                minX = Math.Min(minX, p.X);
                minY = Math.Min(minY, p.Y);
                maxX = Math.Max(maxX, p.X);
                maxY = Math.Max(maxY, p.Y);
            }
            return new CCRect(minX, minY, maxX - minX, maxY - minY);
        }

        public CCPoint ConvertToWorldSpace(CCPoint nodePoint)
        {
            return NodeToWorld().Apply(nodePoint);
        }

        /// <summary>Window space: design points with the origin at the top-left.</summary>
        public CCPoint ConvertToWindowSpace(CCPoint nodePoint)
        {
            CCPoint world = ConvertToWorldSpace(nodePoint);
            return new CCPoint(world.X, CCDirector.SharedDirector.WinSize.Height - world.Y);
        }
        #endregion
    }

    /// <summary>x' = A x + C y + Tx, y' = B x + D y + Ty.</summary>
    internal struct Affine
    {
        public float A, B, C, D, Tx, Ty;

        public CCPoint Apply(CCPoint p)
        {
            return new CCPoint(A * p.X + C * p.Y + Tx, B * p.X + D * p.Y + Ty);
        }

        /// <summary>This transform applied after <paramref name="inner"/>.</summary>
        public Affine Then(Affine inner)
        {
            CCPoint t = Apply(new CCPoint(inner.Tx, inner.Ty));
            return new Affine
            {
                A = A * inner.A + C * inner.B,
                B = B * inner.A + D * inner.B,
                C = A * inner.C + C * inner.D,
                D = B * inner.C + D * inner.D,
                Tx = t.X,
                Ty = t.Y
            };
        }
    }
}
