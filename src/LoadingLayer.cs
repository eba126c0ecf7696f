/*
 * Black full-screen loading overlay that shows a looping three-frame alien beside a loading word,
 * then replaces itself with a scene supplied by a subclass. OnEnter lays out the sprites,
 * schedules the per-frame animation and asks OnTransitionToNextScene for the next scene at once.
 * If a scene comes back, the director swaps to it after LoadingTime. The base version returns
 * null, so a plain LoadingLayer stays on screen. Frame numbers are 1-based and index
 * FilenameAlienFrames.
 */
using Cocos2D;
using System;

namespace Alien
{
    public class LoadingLayer : ScreenOverlays
    {
        private const float LoadingTime = 1.5f;
        private const float PaddingContent = 30f;

        /// <summary>
        /// About 1/15 of a second, so the alien advances roughly 15 frames a second.
        /// </summary>
        private const float AnimationInterval = .06666667f;

        private const string FilenamePropertyList = "loading_alien_pack";
        private const string FilenameLoading = "loading_word";

        private static readonly string[] FilenameAlienFrames
            = { "loading_alien_1.png", "loading_alien_2.png", "loading_alien_3.png" };

        private CCSprite AlienSprite { get; set; }
        private float CurrentDelta { get; set; }
        private int AlienCurrentFrame { get; set; }
        /// <summary>
        /// Runs once before the first instance. It loads the word texture and the alien sprite
        /// sheet into the cache so that frame lookups by name can succeed.
        /// </summary>
        static LoadingLayer()
        {
            CacheManager.AddTexture(FilenameLoading);
            CacheManager.AddPlistTexture(FilenamePropertyList);
        }

        public LoadingLayer() : base()
        {
            Color = new CCColor3B(Microsoft.Xna.Framework.Color.Black);
            Opacity = 255;

            AlienCurrentFrame = 1;
        }

        private static string GetAlienFrameName(int frame)
        {
            CheckAlienFrame(frame);
            return FilenameAlienFrames[frame - 1];
        }

        /// <summary>
        /// Cycles 1, 2, 3, 1: frame 3, which equals the array length, wraps to 1, and any other
        /// valid frame steps up by one. Out-of-range input throws first.
        /// </summary>
        private static int NextAlienFrame(int currentFrameNum)
        {
            CheckAlienFrame(currentFrameNum);
            if (currentFrameNum <= 0 ||
                currentFrameNum >= FilenameAlienFrames.Length)
            {
                return 1;
            }
            else
            {
                return ++currentFrameNum;
            }
        }

        /// <summary>
        /// The hardcoded range 1 to 3 matches the three names in FilenameAlienFrames.
        /// </summary>
        private static void CheckAlienFrame(int frameNum)
        {
            if (frameNum < 1 ||
                frameNum > 3)
            {
                throw new ArgumentException("Invalid alien frame number: " + frameNum);
            }
        }

        public override void OnEnter()
        {
            base.OnEnter();

            AddContent();

            // for the animation
            this.Schedule(UpdateAnimation);
            ScheduleNextScene();
        }

        public virtual CCScene OnTransitionToNextScene()
        {
            return null;
        }

        private void AddContent()
        {
            // AddWord positions itself from AlienSprite, so the alien must be added first.
            AddAlien();
            AddWord();
        }

        private void AddAlien()
        {
            string frameName = GetAlienFrameName(AlienCurrentFrame);


            AlienSprite = new CCSprite();
            AlienSprite.DisplayFrame = CCSpriteFrameCache.SharedSpriteFrameCache.SpriteFrameByName(frameName);

            CCSize screenSize = CCDirector.SharedDirector.WinSize;
            AlienSprite = new CCSprite(CCSpriteFrameCache.SharedSpriteFrameCache.SpriteFrameByName(GetAlienFrameName(AlienCurrentFrame)));
            // Keeps the alien PaddingContent plus half its own width in from the screen's right
            // edge.
            AlienSprite.PositionX = screenSize.Width - PaddingContent - AlienSprite.ContentSize.Width / 2;
            AlienSprite.PositionY = AlienSprite.ContentSize.Height;
            this.AddChild(AlienSprite);
            }

        private void AddWord()
        {
            CCSprite loadingWordSprite = CacheManager.GetSpriteFromTexture(FilenameLoading);
            
            // Sits to the left of the alien with a PaddingContent gap between them, at the same Y.
            loadingWordSprite.PositionX = AlienSprite.PositionX - AlienSprite.ContentSize.Width/2 
                - PaddingContent - loadingWordSprite.ContentSize.Width / 2;
            loadingWordSprite.PositionY = AlienSprite.ContentSize.Height;

            this.AddChild(loadingWordSprite);
        }

        private void UpdateAnimation(float dt)
        {
            CurrentDelta += dt;

            // Resetting to zero instead of subtracting the interval drops any leftover time, so at
            // most one frame advances per tick.
            if (CurrentDelta >= AnimationInterval)
            {
                AlienCurrentFrame = NextAlienFrame(AlienCurrentFrame);
                string frameName = GetAlienFrameName(AlienCurrentFrame);
                AlienSprite.DisplayFrame = CCSpriteFrameCache.SharedSpriteFrameCache.SpriteFrameByName(frameName);

                CurrentDelta = 0f;
            }
        }

        private void ScheduleNextScene()
        {

            {
                // The next scene is built now, on enter, and only shown after LoadingTime.
                var nextScene = OnTransitionToNextScene();
                if (nextScene != null)
                {
                    this.ScheduleOnce(dt =>
                        {
                            CCDirector.SharedDirector.ReplaceScene(nextScene);
                        },
                        LoadingTime);
                }
            }
        }
    }
}
