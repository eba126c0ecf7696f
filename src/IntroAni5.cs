/*
 * Builds the fifth intro scene: one full scene image, with looping bubble and sweat frame sheets
 * over it, under a zoom and a timed hand-off to the next scene. The two sheets are registered in
 * OnLoadSpriteFrames and removed in OnExit. OnEnter places every node from the window size.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class IntroAni5 : IntroBase
    {
        private const string FilenameScene = "intro5_scene";

        private const string BaseFilenameBubble = "intro5_bubble";
        private const string BaseFilenameSweat = "intro5_sweat";

        private const int BubbleMaxFrame = 2;
        private const int SweatMaxFrame = 2;

        /* Override */
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            // Only one still image is needed; the other visuals come from the frame sheets.
            spriteNames.Add(IntroBase.GetImagePath(FilenameScene));

            return spriteNames;
        }

        /* Override */
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            // Registered directly in CacheManager; spriteFrameNames is returned unchanged.
            CacheManager.AddPlistTexture(BaseFilenameBubble, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameSweat, IntrosFolder, RAMPriority.High, false, BodyType.Wall);

            return spriteFrameNames;
        }

        /* Override */
        public override void OnExit()
        {
            base.OnExit();

            // Releases the same two sheets after base.OnExit.
            CacheManager.RemovePList(BaseFilenameBubble, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameSweat, IntrosFolder);
        }

        public override void OnEnter()
        {
            base.OnEnter();

            /* Scene */
            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;
            float positionX = ccWinSize.Width / 2;
            float positionY = ccWinSize.Height / 2;

            CCSprite scene = GetSpriteFromImage(GetImagePath(FilenameScene));
            scene.PositionX = positionX;
            scene.PositionY = positionY;

            /* Bubble  */
            CCPoint bubbleCoord = new CCPoint(positionX, positionY);
            SpriteFrameRepeatAnimation frameBubble = new SpriteFrameRepeatAnimation(BaseFilenameBubble, IntrosFolder, BubbleMaxFrame, AnimationInterval, bubbleCoord, true, true);

            /* Sweat  */
            float sweatPositionX = positionX;
            // The sweat is centred horizontally, at 87.5% of the window height, which is y = 420
            // on a 480-high window.
            float sweatPositionY = ccWinSize.Height * 0.875f;
            CCPoint sweatCoord = new CCPoint(sweatPositionX, sweatPositionY);
            SpriteFrameRepeatAnimation frameSweat = new SpriteFrameRepeatAnimation(BaseFilenameSweat, IntrosFolder, SweatMaxFrame, AnimationInterval, sweatCoord, true, true);

            // The scene image is at the back at -2, sweat at -1, and the bubble on top at the
            // default z.
            AddChild(scene, -2);
            AddChild(frameSweat, -1);
            AddChild(frameBubble);
            // The zoom's point argument (0.5, 0.75) has the same y fraction as the sweat's 0.875
            // only in part; it is passed as given.
            PlayZoomAnimation(10.0f, 0.9f, 1.0f, new CCPoint(0.5f, 0.75f));

            ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
        }
    }
}
