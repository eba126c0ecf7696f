/*
 * Swipe tutorial overlay. It darkens the screen and shows swipe arrows, a looping frame animation
 * near the top, and a finger that slides back and forth between points a quarter screen width
 * either side of centre. A swipe, measured from the first touch's X at begin and end, removes the
 * layer unless the director is paused. The constructor computes LeftX and RightX and adds the
 * finger before StartAnimation, which reads both.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class TutorialSwipeLayer : ScreenOverlays
    {
        private const string FilenameSwipeFinger = "tutorial_swipe_finger";
        private const string FilenameSwipeArrows = "tutorial_swipe_arrows";
        private const string FilenameTutorialBase = "tutorial_swiping";

        private const int TutorialBaseFrames = 4;

        private const float AnimationInterval = 0.5f;

        private const int ArrowsOrderZ = -1;

        private const int FingerOrderZ = 1;

        private const int AnimationOrderZ = 0;

        /// <summary>
        /// Seconds for each one-way finger move.
        /// </summary>
        private const float MoveThresholdTime = 1.0f;

        /// <summary>
        /// X of the first touch at TouchesBegan, compared with the end X in TouchesEnded.
        /// </summary>
        private float swipeStartX = 0;

        private float MoveThresholdX
        {
            get; set;
        }

        private float LeftX
        {
            get; set;
        }

        private float RightX
        {
            get; set;
        }

        private bool ToRight
        {
            get; set;
        }

        private CCSprite Finger
        {
            get; set;
        }

        private float CurrentDelta
        {
            get; set;
        }

        #region Overriding Methods

        public override void TouchesBegan(List<CCTouch> touches)
        {
            base.TouchesBegan(touches);
            this.swipeStartX = TouchHelper.ResolveTouch(touches[0]).X;
        }

        public override void TouchesEnded(List<CCTouch> touches)
        {
            base.TouchesEnded(touches);
            float swipeEndX = TouchHelper.ResolveTouch(touches[0]).X;
            // A swipe made while the director is paused leaves the tutorial showing.
            if (!CCDirector.SharedDirector.IsPaused)
            {
                if (TouchHelper.IsSwipe(this.swipeStartX, swipeEndX))
                {
                    RemoveFromParent();
                }
            }
        }
        #endregion

        #region Constructors

        public TutorialSwipeLayer()
        {
            CCSize screenSize = CCDirector.SharedDirector.WinSize;
            // For an 800-wide screen the threshold is 200, LeftX is 200 and RightX is 600.
            this.MoveThresholdX = screenSize.Width / 4;
            this.LeftX = screenSize.Width / 2 - MoveThresholdX;
            this.RightX = screenSize.Width / 2 + MoveThresholdX;

            this.TouchEnabled = true;

            this.AddSwipeArrows();
            this.AddFinger();
            this.ChangeBackgroundColor();
            this.AddDemonstration();
            this.StartAnimation();
        }
        #endregion

        private void AddDemonstration()
        {
            // The plist texture is cached first so the animation can load its frames by the same
            // name and folder.
            CacheManager.AddPlistTexture(FilenameTutorialBase, ScreenOverlaysFolder, RAMPriority.High, false, BodyType.Wall);

            CCSize screenSize = CCDirector.SharedDirector.WinSize;
            float screenCenterX = screenSize.Width * 0.5f;
            // The animation centre sits 185 units below the top edge.
            CCPoint position = new CCPoint(screenCenterX, screenSize.Height - 185f);
            SpriteFrameRepeatAnimation animation = new SpriteFrameRepeatAnimation(
                FilenameTutorialBase,
                ScreenOverlaysFolder,
                TutorialBaseFrames, 
                AnimationInterval, 
                position, 
                true,
                true);

            this.AddChild(animation, AnimationOrderZ);
        }

        private void AddSwipeArrows()
        {
            CCSprite spriteArrows = this.GetSpriteFromImage(ScreenOverlays.GetImagePath(FilenameSwipeArrows));

            spriteArrows.PositionX = CCDirector.SharedDirector.WinSize.Width / 2;
            spriteArrows.PositionY = 125f;
            // 192 of 255 leaves the arrows about three quarters opaque.
            spriteArrows.Opacity = 192;
            this.AddChild(spriteArrows, ArrowsOrderZ);
        }

        private void AddFinger()
        {
            this.Finger = this.GetSpriteFromImage(ScreenOverlays.GetImagePath(FilenameSwipeFinger));
            Finger.PositionX = CCDirector.SharedDirector.WinSize.Width / 2;
            Finger.PositionY = 100f;
            this.AddChild(Finger, FingerOrderZ);
        }

        private void StartAnimation()
        {
            // ToRight starts false, so the first move goes from centre to LeftX. That half-length
            // trip still takes a full second; later trips cover LeftX to RightX.
            float posX = this.ToRight ? this.RightX : this.LeftX;
            float posY = Finger.PositionY;
            CCPoint point = new CCPoint(posX, posY);
            CCMoveTo move = new CCMoveTo(MoveThresholdTime, point);
            // When each move ends, this flips the direction and starts a new move-plus-callback
            // sequence. That keeps the finger sweeping with no fixed end.
            CCCallFuncN update = new CCCallFuncN((node) =>
            {
                this.ToRight = !this.ToRight;
                this.StartAnimation();
            });

            var sequence = new CCSequence(move, update);
            Finger.RunAction(sequence);
        }

        /// <summary>
        /// Hides the inherited Scene. Each get builds a new scene holding a fresh layer.
        /// </summary>
        public static new CCScene Scene
        {
            get
            {
                TutorialSwipeLayer layer = new TutorialSwipeLayer();
                CCScene ccScene = new CCScene();
                ccScene.AddChild(layer);
                return ccScene;
            }
        }

        private void ChangeBackgroundColor()
        {
            // A black tint at opacity 100 of 255 dims what lies beneath the overlay.
            this.Color = new CCColor3B(Microsoft.Xna.Framework.Color.Black);
            this.Opacity = 100;
        }
    }
}
