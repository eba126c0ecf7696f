/*
 * A wall that breaks when hit hard enough. Force is the collision speed times the other body's
 * mass, and it is compared against BreakThreshold. Breaking plays the break sound and the
 * six-frame break animation. When the animation ends, the wall removes its own sprite and body and
 * makes each registered piece dynamic so it falls, then schedules the piece's removal. After that
 * it drops the pieces and removes itself from the stage content. CompareTo orders walls by
 * BreakableGroup.
 */
using System;
using System.Collections.Generic;

using Box2D.Dynamics;

using Cocos2D;

namespace Alien
{
    public abstract class BreakableWall
        : Breakable
        , IComparable<BreakableWall>
    {
        protected const int AnimatedFrames = 6;

        private List<BreakableWallPiece> WallPieces { get; set; }

        protected override void OnAnimationFinished()
        {
            RemoveSprite();
            RemoveBody();
            // Pieces must already have been registered through AddChildPiece; pieces added after
            // this point are never released.
            foreach (BreakableWallPiece piece in WallPieces)
            {
                piece.GetBody().MakeDynamic();
                piece.ScheduleRemoval();
            }
            CleanAll();
        }
        protected abstract void PlayImpactSound();

        protected BreakableWall(BodyType type, GameObjectParameters parameters, int breakableGroup, int breakThreshold)
            : base(type, parameters, breakableGroup, 0.05f, AnimatedFrames)
        {
            WallPieces = new List<BreakableWallPiece>();
            BreakThreshold = breakThreshold;
        }

        public int CompareTo(BreakableWall other)
        {
            return this.BreakableGroup.CompareTo(other.BreakableGroup);
        }

        public void AddChildPiece(BreakableWallPiece piece)
        {
            WallPieces.Add(piece);
        }

        /// <summary>
        /// Example: a speed of 4 against a body of mass 3 gives a force of 12, which breaks a wall
        /// with threshold 10; a force of exactly 10 does not, because the test is strictly greater.
        /// </summary>
        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            float collisionSpeed = this.GetBody().GetCollisionSpeedFromBody(bodyNode);

            if (!Broken)
            {
                float totalForce = collisionSpeed * bodyNode.GetMassData().mass;

                CCLog.Log("TotalForce: " + totalForce.ToString());
                CCLog.Log("BreakThreshold: " + this.BreakThreshold.ToString());

                if (totalForce > this.BreakThreshold)
                {
                    this.OnWallBreak();
                    // Once Broken is true, later contacts skip the force check, so the break sound
                    // and animation start only once.
                    Broken = true;
                }
            }

            // The hit that breaks the wall plays the break sound instead; weaker hits play the
            // impact sound only above a speed of 2.
            if(!Broken && collisionSpeed > 2)
            {
                this.PlayImpactSound();
            }
        }

        protected void OnWallBreak()
        {
            CCLog.Log("Wall is breaking");
            PlayBreakSound();
            PlayBreakAnimation();
        }
        private void CleanAll()
        {
            // Clearing the list means a second call finds no pieces to release.
            WallPieces.Clear();

            GameLayer.Instance.Stage.Content.RemoveGameObject(this);
            RemoveSpriteAndBody();
        }
    }
}
