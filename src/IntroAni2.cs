/*
 * Builds the second intro scene: a still earth image plus four looping frame-sheet animations
 * (space, bubble, ship, sweat) laid out relative to the window, followed by a screen shake and a
 * timed hand-off to the next scene. The base loader first collects the still-image path from
 * OnLoadSprites and the frame sheets registered by OnLoadSpriteFrames. OnEnter then builds and
 * layers the nodes. OnExit releases the same four sheets, so the Base* constants must stay in step
 * across those two methods.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class IntroAni2 : IntroBase
    {
        /// <summary>
        /// A single still image, loaded by path, unlike the Base* names below, which name plist
        /// frame sheets.
        /// </summary>
        private const string FilenameEarth = "intro2_earth";

        /// <summary>
        /// Base names of plist frame sheets in IntrosFolder; each one is registered in
        /// OnLoadSpriteFrames and removed in OnExit.
        /// </summary>
        private const string BaseFilenameSpace = "intro2_space";
        private const string BaseFilenameBubble = "intro2_bubble";
        private const string BaseFilenameShip = "intro2_ship";
        private const string BaseFilenameSweat = "intro2_sweat";

        /// <summary>
        /// Frame counts handed to SpriteFrameRepeatAnimation for the sheet with the matching base
        /// name.
        /// </summary>
        private const int SpaceMaxFrame = 8;
        private const int BubbleMaxFrame = 2;
        private const int ShipMaxFrame = 8;
        private const int SweatMaxFrame = 3;

        /* Override */
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            // Appends to the caller's list and returns that same list, so the earth image is
            // loaded together with whatever the base added.
            spriteNames.Add(IntroBase.GetImagePath(FilenameEarth));

            return spriteNames;
        }

        /* Override */
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            // The sheets go straight into CacheManager rather than into spriteFrameNames, so the
            // dictionary comes back unchanged.
            CacheManager.AddPlistTexture(BaseFilenameSpace, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameBubble, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameShip, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameSweat, IntrosFolder, RAMPriority.High, false, BodyType.Wall);

            return spriteFrameNames;
        }

        /* Override */
        public override void OnExit()
        {
            base.OnExit();

            // The sheets are released only after base.OnExit has run.
            CacheManager.RemovePList(BaseFilenameSpace, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameBubble, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameShip, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameSweat, IntrosFolder);
        }

        public override void OnEnter()
        {
            base.OnEnter();

            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;
            float positionX = ccWinSize.Width / 2;
            float positionY = ccWinSize.Height / 2;

            /* Space  */
            CCPoint spaceCoord = new CCPoint(positionX, positionY);
            // The space loop is centred on the window.
            SpriteFrameRepeatAnimation frameSpace = new SpriteFrameRepeatAnimation(BaseFilenameSpace, IntrosFolder, SpaceMaxFrame, AnimationInterval, spaceCoord, true, true);

            /* Bubble  */
            float bubblePositionX = ccWinSize.Width / 2;
            float bubblePositionY = ccWinSize.Height / 2;
            CCPoint bubbleCoord = new CCPoint(bubblePositionX, bubblePositionY);
            SpriteFrameRepeatAnimation frameBubble = new SpriteFrameRepeatAnimation(BaseFilenameBubble, IntrosFolder, BubbleMaxFrame, AnimationInterval, bubbleCoord, true, true);

            /* Ship  */
            float shipPositionX = ccWinSize.Width * 0.625f;
            float shipPositionY = ccWinSize.Height / 2;
            CCPoint shipCoord = new CCPoint(shipPositionX, shipPositionY);
            SpriteFrameRepeatAnimation frameShip = new SpriteFrameRepeatAnimation(BaseFilenameShip, IntrosFolder, ShipMaxFrame, AnimationInterval, shipCoord, true, true);

            /* Sweat  */
            float sweatPositionX = ccWinSize.Width * 0.9375f;
            float sweatPositionY = ccWinSize.Height / 2;
            CCPoint sweatCoord = new CCPoint(sweatPositionX, sweatPositionY);
            SpriteFrameRepeatAnimation frameSweat = new SpriteFrameRepeatAnimation(BaseFilenameSweat, IntrosFolder, SweatMaxFrame, AnimationInterval, sweatCoord, true, true);

            /* Earth */
            CCSprite earth = GetSpriteFromImage(GetImagePath(FilenameEarth));
            // The earth is placed from its own content size, not the window's; a 400x200 image
            // lands at (60, 50).
            earth.PositionX = earth.ContentSize.Width * 0.15f;
            earth.PositionY = earth.ContentSize.Height * 0.25f;

            // Lower z draws further back, so space sits behind everything, ship, sweat and earth
            // share z -1, and the bubble, at the default z, draws on top.
            AddChild(frameSpace, -2);
            AddChild(frameShip, -1);
            AddChild(frameSweat, -1);
            AddChild(earth, -1);
            AddChild(frameBubble);

            PlayShakeAnimation(50.0f, 2.0f, 1.5f);
            Logger.Print(GetType(), "Transitioning to the next scene...");
            // Hands control to IntroManager once MediumDurationSeconds have passed after entry.
            ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
        }
    }

}
