/*
 * Camera that keeps a followed character centred on the layer it moves, clamped inside a world
 * rectangle built from four borders. It zooms that layer between 0.5 and 1 in steps of 0.01 per
 * Step. Before OnStageStart it zooms out until the horizontal boundaries meet. After that, a
 * target from SetNewTarget zooms it out while the target is off screen and in while there is room,
 * and without a target the scale creeps back to 1. Each scale change reruns ResetBounds, and the
 * background layer copies the scale and position.
 */
using Microsoft.Xna.Framework;
using Cocos2D;
using System;
namespace Alien
{
    public class ZoomCCFollow : CCFollow
    {
		public const float ZoomChange = .01f;
		public const float ZoomChangeThreshold = 20f;
        private IZoomTarget ZoomTarget;
		private Character lCharacter;
        private CCRect OrigRect;
        private CCSize winSize = CCDirector.SharedDirector.WinSize;
        private CCPoint CharPostion;
        private bool StageStarted;
		private bool clearTarget = true;
		/// <summary>
		/// The followed node must be a Character, or the cast throws. The initial zoom target is
		/// applied one second later through the stage's ZoomFollow.
		/// </summary>
		public ZoomCCFollow(CCNode followedNode, IZoomTarget inititaltarget, Border top, Border right, Border bottom, Border left) : base(followedNode, GetRectFromBorders(top, right, bottom, left))
		{
			OrigRect = GetRectFromBorders(top, right, bottom, left);
			lCharacter = (Character)followedNode;
			GameLayer.Instance.ScheduleOnce(_ => GameLayer.Instance.Stage.Content.ZoomFollow.SetNewTarget(inititaltarget), 1);
		}

        /// <summary>
        /// Borders are in physics units and are scaled into points by Constants.PtmRatio. The
        /// rectangle spans from the left and bottom borders to the right and top ones.
        /// </summary>
        public static CCRect GetRectFromBorders(Border top, Border right, Border bottom, Border left)
        {
            float Left = left.Location.x * Constants.PtmRatio;
            float Bot = bottom.Location.y * Constants.PtmRatio;
            float Right = right.Location.x * Constants.PtmRatio;
            float Top = top.Location.y * Constants.PtmRatio;
            float Width = Right - Left;
            float Height = Top - Bot;
            return new CCRect(Left, Bot, Width, Height);
        }
        //gets called when stage is loaded at zero second and begins scale actions
        public void OnStageStart()
        {
            StageStarted = true;
        }
   
		public void SetNewTarget(IZoomTarget target)
		{
			// A null target does not clear ZoomTarget at once. The flag makes Step drop it at the
			// end of its next run, after that frame's zoom.
			if (target == null)
			{
				clearTarget = true;
				return;
			}
			ZoomTarget = target;
		    clearTarget = false;
		}

        #region CCAction Overrides
        public override void Stop()
        {
            m_pTarget = null;
            clearTarget = false;
            base.Stop();
        }
        #endregion
        /// <summary>
        /// Negative when the point is off screen on that axis, otherwise the distance to the nearer
        /// screen edge. On a screen 800 wide, 100 gives 400 - 300 = 100, 700 gives 100 and 900
        /// gives -100.
        /// </summary>
        public float TargetOnScreenX(float pTargetScreenLocX)
        {
            if (pTargetScreenLocX < 0)
            {
                return pTargetScreenLocX;
            }
            if (pTargetScreenLocX > m_obFullScreenSize.X)
            {
                return m_obFullScreenSize.X - pTargetScreenLocX;
            }
            return m_obHalfScreenSize.X - Math.Abs(m_obHalfScreenSize.X - pTargetScreenLocX);
        }
        public float TargetOnScreenY(float pTargetScreenLocY)
        {
            if (pTargetScreenLocY < 0)
            {
                return pTargetScreenLocY;
            }
            if (pTargetScreenLocY > m_obFullScreenSize.Y)
            {
                return m_obFullScreenSize.Y - pTargetScreenLocY;
            }
            return m_obHalfScreenSize.Y - Math.Abs(m_obHalfScreenSize.Y - pTargetScreenLocY);

        }
        public void ResetBounds()
        {
            // Position limits for the current scale, taken from the world rectangle's origin and
            // its scaled size against the full screen size.
            m_fLeftBoundary = -((OrigRect.Origin.X + OrigRect.Size.Width * m_pTarget.Scale) - m_obFullScreenSize.X);
            m_fRightBoundary = -(OrigRect.Origin.X);
            m_fTopBoundary = -(OrigRect.Origin.Y);
            m_fBottomBoundary = -((OrigRect.Origin.Y + OrigRect.Size.Height * m_pTarget.Scale) - m_obFullScreenSize.Y);
            m_bBoundaryFullyCovered = false;
            
            if (m_fRightBoundary < m_fLeftBoundary)
            {
                // screen width is larger than world's boundary width
                //set both in the middle of the world
                m_fRightBoundary = m_fLeftBoundary = (m_fLeftBoundary + m_fRightBoundary) / 2;
            }

            if (m_fTopBoundary < m_fBottomBoundary)
            {
                // screen width is larger than world's boundary width
                //set both in the middle of the world
                m_fTopBoundary = m_fBottomBoundary = (m_fTopBoundary + m_fBottomBoundary) / 2;
            }

            // Flags the case where both axes have collapsed, leaving the layer a single allowed
            // position.
            if ((m_fTopBoundary == m_fBottomBoundary) && (m_fLeftBoundary == m_fRightBoundary))
            {
                m_bBoundaryFullyCovered = true;
            }
        }
        private CCPoint getTargetPoint()
        {
            // Also records the character's window position in CharPostion for Step to use. On each
            // axis, the target's origin moves by half its bounding box away from the character.
            var worldSpacePointOfObject = ZoomTarget.ConvertToWindowSpace(new CCPoint(0, 0));
            CharPostion = GameLayer.Instance.Stage.Content.Character.ConvertToWindowSpace(new CCPoint(0, 0));
            if (CharPostion.X < worldSpacePointOfObject.X)
            {
                worldSpacePointOfObject.X = worldSpacePointOfObject.X + ZoomTarget.GetWorldBoundingBox().Size.Width / 2;
            }
            else
            {
                worldSpacePointOfObject.X = worldSpacePointOfObject.X - ZoomTarget.GetWorldBoundingBox().Size.Width / 2;
            }
            if (CharPostion.Y < worldSpacePointOfObject.Y)
            {
                worldSpacePointOfObject.Y = worldSpacePointOfObject.Y + ZoomTarget.GetWorldBoundingBox().Size.Height / 2;
            }
            else
            {
                worldSpacePointOfObject.Y = worldSpacePointOfObject.Y - ZoomTarget.GetWorldBoundingBox().Size.Height / 2;
            }
            return worldSpacePointOfObject;
        }
		/// <summary>
		/// Zooming in needs a screen margin on both axes larger than the world size divided by the
		/// scale, times 0.01. A world 2000 wide at scale 0.5 needs more than 40 points.
		/// </summary>
		private bool CanZoomIn(float XDistance, float YDistance)
		{
			if (XDistance - OrigRect.Size.Width / m_pTarget.Scale * ZoomChange < 0)
			{
				return false;
            }

			if (YDistance - OrigRect.Size.Height / m_pTarget.Scale * ZoomChange < 0)
			{
				return false;
			}
			return true;
		}
		public override void Step(float dt)
		{
            float XonScreen = 0;
			float YonScreen = 0;
            // A stopped action has no target, so Step stops it and returns without moving
            // anything.
            if (m_pTarget == null)
			{
				clearTarget = true;
				this.Stop();
				return;
			}
			float scaleTo = m_pTarget.Scale;
            if (StageStarted == false)
            {
                 // Zooms out each frame until the horizontal boundaries meet or the 0.5 floor is
                 // reached.
                 if (m_fLeftBoundary != m_fRightBoundary)
                 {
				    m_pTarget.Scale -= ZoomChange;
                 }
                 m_pTarget.Scale = MathHelper.Clamp(m_pTarget.Scale, .5f, 1f);
				 ResetBounds();
            }
			else if (ZoomTarget != null)
		    {
                CCPoint WorldSpaceOFTarget = getTargetPoint();
                m_pTarget.AnchorPoint = CharPostion;
                XonScreen = TargetOnScreenX(WorldSpaceOFTarget.X);
                YonScreen = TargetOnScreenY(WorldSpaceOFTarget.Y);
                // Being out of view on either axis zooms out. Otherwise the camera zooms in only
                // when there is enough margin, and the scale stays the same if there is not.
                if (XonScreen < 0f || YonScreen < 0f)
                {
                    scaleTo = m_pTarget.Scale - ZoomChange;
                }
                else if (CanZoomIn(XonScreen, YonScreen))
                {
                    scaleTo = m_pTarget.Scale + ZoomChange;
                }
                scaleTo = MathHelper.Clamp(scaleTo, .5f, 1f);
                if (scaleTo != m_pTarget.Scale)
                {
                    m_pTarget.Scale = scaleTo;
                    ResetBounds();
                }
		    }
		    else if (m_pTarget.Scale < 1)
		    {
			    m_pTarget.Scale += ZoomChange;
			    ResetBounds();
		    }				
            // Puts the followed node at the screen's centre, then clamps the position to the
            // boundaries from ResetBounds.
            CCPoint resultant = m_pobFollowedNode.Position * m_pTarget.Scale;
			CCPoint thepoint = m_obHalfScreenSize - resultant;
            m_pTarget.Position = new CCPoint(MathHelper.Clamp(thepoint.X, m_fLeftBoundary, m_fRightBoundary), MathHelper.Clamp(thepoint.Y, m_fBottomBoundary, m_fTopBoundary));

            if (GameLayer.Instance.BGLayer.Scale != m_pTarget.Scale)
            {
                GameLayer.Instance.BGLayer.Scale = m_pTarget.Scale;
            }
            GameLayer.Instance.BGLayer.ChangePosition(m_pTarget);
		
			if (clearTarget)
			{
				ZoomTarget = null;
                clearTarget = false;
			}
		}
    }
}
