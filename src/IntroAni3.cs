/*
 * Builds the third intro scene: an outline backdrop, a looping space sheet, earth and ship-parts
 * stills, and a ship pinned to a fire animation, all under a zoom. The start-fire loop is kept in
 * a field, so PlaySubsequentFire can swap it for the subsequent-fire loop two seconds after entry.
 * OnLoadSprites and OnLoadSpriteFrames register the assets that OnEnter and PlaySubsequentFire
 * use. OnExit removes the three frame sheets again. A separate one-shot timer moves on to the next
 * scene.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class IntroAni3 : IntroBase
    {
        private const string FilenameOutline = "intro3_outline";
        private const string FilenameEarth = "intro3_earth";
        private const string FilenameShip = "intro3_ship";
        private const string FilenameShipParts = "intro3_ship_parts";

        private const string BaseFilenameSpace = "intro3_space";
        private const string BaseFilenameStartFire = "intro3_start_fire";
        private const string BaseFilenameSubsequentFire = "intro3_subsequent_fire";

        private const int SpaceMaxFrame = 8;
        private const int StartFireMaxFrame = 6;
        private const int SubsequentFireMaxFrame = 3;

        // Cached Values
        private SpriteFrameAnimation startFireFx;

        /// <summary>
        /// Window fractions shared by both fire loops, so the replacement appears where the first
        /// one was.
        /// </summary>
        private const float StartFireWinPercentageX = 0.6f;
        private const float StartFireWinPercentageY = 0.6f;

        /* Override */
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            spriteNames.Add(IntroBase.GetImagePath(FilenameOutline));
            spriteNames.Add(IntroBase.GetImagePath(FilenameEarth));
            spriteNames.Add(IntroBase.GetImagePath(FilenameShip));
            spriteNames.Add(IntroBase.GetImagePath(FilenameShipParts));

            return spriteNames;
        }

        /* Override */
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            // Registers the three sheets directly with CacheManager; the dictionary is returned
            // unchanged.
            CacheManager.AddPlistTexture(BaseFilenameSpace, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameStartFire, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameSubsequentFire, IntrosFolder, RAMPriority.High, false, BodyType.Wall);

            return spriteFrameNames;
        }

        /* Override */
        public override void OnExit()
        {
            base.OnExit();

            // Frees the sheets after base.OnExit; this must match the three registered above.
            CacheManager.RemovePList(BaseFilenameSpace, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameStartFire, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameSubsequentFire, IntrosFolder);
        }

        public override void OnEnter()
        {
            base.OnEnter();

            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;
            float winWidth = ccWinSize.Width;
            float winHeight = ccWinSize.Height;

            float positionX = ccWinSize.Width / 2;
            float positionY = ccWinSize.Height / 2;
            CCSprite outline = GetSpriteFromImage(GetImagePath(FilenameOutline));
            outline.PositionX = positionX;
            outline.PositionY = positionY;

            CCPoint spaceCoord = new CCPoint(positionX, positionY);
            SpriteFrameRepeatAnimation frameSpace = new SpriteFrameRepeatAnimation(BaseFilenameSpace, IntrosFolder, SpaceMaxFrame, AnimationInterval, spaceCoord, true, true);

            /* Earth */
            CCSprite earth = GetSpriteFromImage(GetImagePath(FilenameEarth));
            // On an 800x480 window the earth sits at (120, 48).
            earth.PositionX = winWidth * 0.15f;
            earth.PositionY = winHeight * 0.1f;

            // Startup Fire
            float fireX = winWidth * StartFireWinPercentageX;
            float fireY = winHeight * StartFireWinPercentageY;
            CCPoint fireCoord = new CCPoint(fireX, fireY);
            startFireFx = new SpriteFrameRepeatAnimation(BaseFilenameStartFire, IntrosFolder, StartFireMaxFrame, AnimationInterval, fireCoord, true, true);

            // Ship
            CCSprite startUpSprite = CacheManager.GetSpriteFromPListFrame(SpriteAnimationHelper.GetFilename(BaseFilenameStartFire, 1), SpriteAnimationHelper.GetPListPath(IntrosFolder, BaseFilenameStartFire));
            float fireWidth = startUpSprite.ContentSize.Width;
            float fireHeight = startUpSprite.ContentSize.Height;

            CCSprite ship = GetSpriteFromImage(GetImagePath(FilenameShip));
            // The ship's x is fireX - fireWidth/2 + 0.35636 * fireWidth, which is 35.636% of the
            // way across a fire frame measured from fireX - fireWidth/2; a 100-wide frame at fireX
            // 480 gives 465.636.
            ship.PositionX = fireX - (fireWidth / 2 - fireWidth * 0.35636f);
            // The same idea in y, at 44.928% of the frame height: a 100-tall frame at fireY 288
            // gives 282.928.
            ship.PositionY = fireY - (fireHeight / 2 - fireHeight * 0.44928f);

            // Ship Parts
            CCSprite shipParts = GetSpriteFromImage(GetImagePath(FilenameShipParts));
            shipParts.PositionX = winWidth * 0.7f;
            shipParts.PositionY = winHeight * 0.25f;

            // The outline is furthest back; space, earth and ship share z -2; the fire draws over
            // the ship at -1; the ship parts are in front at 0.
            AddChild(outline, -3);
            AddChild(frameSpace, -2);
            AddChild(earth, -2);
            AddChild(ship, -2);
            AddChild(startFireFx, -1);
            AddChild(shipParts, 0);

            PlayZoomAnimation(10.0f, 0.9f, 1.0f, new CCPoint(0.4f, 0.4f));
            // A one-shot timer, separate from the transition timer below; it swaps in the
            // subsequent fire 2 seconds after entry.
            ScheduleOnce(PlaySubsequentFire, 2.0f);

            ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
        }

        /// <summary>
        /// Recomputes the fire position from the current WinSize, so the new loop lands on the old
        /// one's spot only while the window size is unchanged.
        /// </summary>
        private void PlaySubsequentFire(float dt)
        {
            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;

            float fireX = ccWinSize.Width * StartFireWinPercentageX;
            float fireY = ccWinSize.Height * StartFireWinPercentageY;
            CCPoint fireCoord = new CCPoint(fireX, fireY);
            SpriteFrameRepeatAnimation frameFire = new SpriteFrameRepeatAnimation(BaseFilenameSubsequentFire, IntrosFolder, SubsequentFireMaxFrame, AnimationInterval, fireCoord, true, true);

            // Removes the start fire with cleanup false before adding its replacement at the same
            // z -1.
            RemoveChild(startFireFx, false);
            AddChild(frameFire, -1);
        }
    }
}
