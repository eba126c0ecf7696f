/*
 * Tap tutorial overlay. It shows a finger sprite centred on screen that swaps between untapped and
 * tapped textures every 0.2 s or so. On any touch end while the director is not paused, it calls
 * the dismissal handlers, stops its update and removes itself.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework.Graphics;
using Cocos2D;

namespace Alien
{
    public class TutorialTapLayer : ScreenOverlays
    {
        private const string FilenameFingerUntapped = "tutorial_tap_finger_1";

        private const string FilenameFingerTapped = "tutorial_tap_finger_2";

        private const float AnimationInterval = 0.2f;

        private float CurrentDelta
        {
            get; set;
        }

        private CCTexture2D fingerUntapped;

        private CCTexture2D fingerTapped;

        private CCSprite finger;

        private bool Tapped
        {
            get; set;
        }

        public delegate void OnLayerDismissedHandler();

        private event OnLayerDismissedHandler onLayerDismissedHandlers;

        /// <summary>
        /// The handler is added to the event; TouchesEnded checks the event for null before raising
        /// it.
        /// </summary>
        public TutorialTapLayer(OnLayerDismissedHandler handler)
        {
            this.onLayerDismissedHandlers += handler;

            this.TouchEnabled = true;
            this.Tapped = false;
            this.ChangeBackgroundColor();
            this.SetupTapAnimation();
        }

        public override void TouchesEnded(List<CCTouch> touches)
        {
            base.TouchesEnded(touches);
            if (!CCDirector.SharedDirector.IsPaused)
            {
                if (this.onLayerDismissedHandlers != null)
                {
                    this.onLayerDismissedHandlers();
                }
                // The update is stopped before the layer leaves its parent, so no further texture
                // swaps run.
                this.Unschedule(this.UpdateAnimation);
                this.RemoveFromParent();
            }
        }

        private void SetupTapAnimation()
        {
            // Only the textures are kept; the animation swaps them on a single sprite.
            fingerUntapped = this.GetSpriteFromImage(ScreenOverlays.GetImagePath(FilenameFingerUntapped)).Texture;
            fingerTapped = this.GetSpriteFromImage(ScreenOverlays.GetImagePath(FilenameFingerTapped)).Texture;

            this.AddFinger();
            // An interval of 0 runs UpdateAnimation every frame; timing comes from summing dt.
            this.Schedule(this.UpdateAnimation, 0f);
        }

        private void AddFinger()
        {
            finger = new CCSprite(fingerUntapped);
            finger.PositionX = CCDirector.SharedDirector.WinSize.Width / 2;
            finger.PositionY = CCDirector.SharedDirector.WinSize.Height / 2;
            this.AddChild(finger, 0);
        }

        private void UpdateAnimation(float dt)
        {
            this.CurrentDelta += dt;
            // The check is strict. At 60 fps a swap comes after about 12 to 13 frames, and
            // resetting to 0 drops the overshoot.
            if (CurrentDelta > AnimationInterval)
            {
                finger.Texture = this.Tapped ? fingerUntapped : fingerTapped;
                this.Tapped = !Tapped;
                this.CurrentDelta = 0;
            }
        }

        private void ChangeBackgroundColor()
        {
            this.Color = new CCColor3B(Microsoft.Xna.Framework.Color.Black);
            this.Opacity = 100;
        }
    }
}
