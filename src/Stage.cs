/*
 * Base node for one stage. It holds the level's game contents as a child and turns touches into
 * either the character's special move or activation of the interactables. A touch that begins
 * while the character is in ball form activates the interactables at once, and the matching touch
 * end then does nothing. Otherwise the touch begin records the first touch's X, and the touch end
 * triggers the special move on a swipe the character can use, or else activates the interactables.
 * Pause and Resume apply recursively to this node and its children.
 */
using Alien.Objects;
using Cocos2D;
using System.Collections.Generic;


namespace Alien
{
    /// <summary>
    ///     Each stage of the game.
    ///     Update the stage by calling the BaseUpdate.
    /// </summary>
    public class Stage : CCNode
    {
        private const int ContentOthersOrderZ = 0;                

        #region My Properties

        public GameContents Content { get; private set; }
        public StageStats Stats { get; private set; }

        private bool IgnoreSwipe { get; set; }
        /// <summary>
        /// Derived from the stored start and end X values, so it is meaningful only after both
        /// touch handlers have run for the same gesture.
        /// </summary>
        private bool SwipeRegistered { get { return TouchHelper.IsSwipe(SwipeStartX, SwipeEndX); } }
        private float SwipeStartX { get; set; }
        private float SwipeEndX { get; set; }

        #endregion

        #region Constructor

        protected Stage(GameContents content, StageStats stats)
        {
            Content = content;
            Stats = stats;
            // Content is added as a child, so the recursive pause and resume below also reach it.
            AddChild(content, ContentOthersOrderZ);
        }
        #endregion

        public virtual void OnCreate()
        {
            Content.OnCreate();
        }

        public virtual void OnStart()
        {
            Content.OnStart();
        }

        public virtual void Stop()
        {
        }

        public virtual void Pause()
        {
            ScheduleHelper.PauseRecursively(this); 
        }

        public virtual void Resume()
        {
            ScheduleHelper.ResumeRecursively(this);
        }

        public void OnTouchesBegan(List<CCTouch> touches)
        {
            //Ignore swipe if character is in ball form.
            IgnoreSwipe = Content.Character.InBallForm;

            if (IgnoreSwipe)
            {
                ActivateInteractables();
                return;
            }

            SwipeStartX = TouchHelper.ResolveTouch(touches[0]).X;
        }

        public void OnTouchesEnded(List<CCTouch> touches)
        {
            if (IgnoreSwipe) return;

            SwipeEndX = TouchHelper.ResolveTouch(touches[0]).X;

            if (SwipeRegistered && Content.Character.CanActivateSpecialMove)
            {
                ActivateCharacterAbility();
                return;
            }

            ActivateInteractables();
        }

        private void ActivateInteractables()
        {
            Content.Interactables.Activate();
        }

        private void ActivateCharacterAbility()
        {
            // Direction follows the change in X: a start of 100 and an end of 300 gives Right,
            // while equal values give Left.
            var direction = (SwipeEndX > SwipeStartX) ? SpecialMoveDirection.Right : SpecialMoveDirection.Left;
            Content.Character.ActivateSpecialMove(direction);
        }
    }
}
