/*
 * Builds the fourth intro scene: outline, mountain and forest stills centred on the window, with
 * looping ship and smoke sheets between them, under a zoom and a timed hand-off to the next scene.
 * Only the two frame sheets are registered in OnLoadSpriteFrames, and OnExit removes them again.
 * The ship and smoke are placed using the size of frame 1 of each sheet, so their height depends
 * on that art rather than on the window.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class IntroAni4 : IntroBase
    {
        /// <summary>
        /// The still outline image; the field name differs from its value but points to the same
        /// asset.
        /// </summary>
        private const string FilenameScreenline = "intro4_outline";
        private const string FilenameMountain = "intro4_mountain";
        private const string FilenameForest = "intro4_forest";

        private const string BaseFilenameShip = "intro4_ship";
        private const string BaseFilenameSmoke = "intro4_smoke";

        private const int ShipMaxFrame = 4;
        private const int SmokeMaxFrame = 5;

        /* Override */
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            // The three stills join the list that the base loads from.
            spriteNames.Add(IntroBase.GetImagePath(FilenameScreenline));
            spriteNames.Add(IntroBase.GetImagePath(FilenameMountain));
            spriteNames.Add(IntroBase.GetImagePath(FilenameForest));

            return spriteNames;
        }

        /* Override */
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            // Registered in CacheManager only; the returned dictionary is unchanged.
            CacheManager.AddPlistTexture(BaseFilenameShip, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameSmoke, IntrosFolder, RAMPriority.High, false, BodyType.Wall);

            return spriteFrameNames;
        }

        /* Override */
        public override void OnExit()
        {
            base.OnExit();

            // Must match the sheets registered in OnLoadSpriteFrames.
            CacheManager.RemovePList(BaseFilenameShip, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameSmoke, IntrosFolder);
        }

        public override void OnEnter()
        {
            Logger.Print(GetType(), ": OnEnter()");
            base.OnEnter();

            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;
            float positionX = ccWinSize.Width / 2;
            float positionY = ccWinSize.Height / 2;

            CCSprite screenline = GetSpriteFromImage(GetImagePath(FilenameScreenline));
            screenline.PositionX = positionX;
            screenline.PositionY = positionY;

            CCSprite mountain = GetSpriteFromImage(GetImagePath(FilenameMountain));
            mountain.PositionX = positionX;
            mountain.PositionY = positionY;

            /* Ship  */
            CCSprite spriteFrameShip = CacheManager.GetSpriteFromPListFrame(SpriteAnimationHelper.GetFilename(BaseFilenameShip, 1), SpriteAnimationHelper.GetPListPath(IntrosFolder, BaseFilenameShip));
            float shipX = ccWinSize.Width * 0.4875f;
            // Half the ship frame height; for a 200-tall frame the ship is centred at y = 100.
            float commonY = spriteFrameShip.ContentSize.Height / 2;
            CCPoint shipCoord = new CCPoint(shipX, commonY);
            SpriteFrameRepeatAnimation frameShip = new SpriteFrameRepeatAnimation(BaseFilenameShip, IntrosFolder, ShipMaxFrame, AnimationInterval, shipCoord, true, true);

            /* Smoke  */
            CCSprite spriteFrameSmoke = CacheManager.GetSpriteFromPListFrame(SpriteAnimationHelper.GetFilename(BaseFilenameSmoke, 1), SpriteAnimationHelper.GetPListPath(IntrosFolder, BaseFilenameSmoke));
            // The smoke is moved left by half its frame width from the window's right edge, and
            // its y is half of commonY; a 100x80 frame on an 800-wide window, with a 200-tall ship
            // frame, gives (750, 50).
            float smokeX = ccWinSize.Width - spriteFrameSmoke.ContentSize.Width / 2;
            float smokeY = commonY / 2;
            CCPoint smokeCoord = new CCPoint(smokeX, smokeY);
            SpriteFrameRepeatAnimation frameSmoke = new SpriteFrameRepeatAnimation(BaseFilenameSmoke, IntrosFolder, SmokeMaxFrame, AnimationInterval, smokeCoord, true, true);

            /* Forest */
            CCSprite forest = GetSpriteFromImage(GetImagePath(FilenameForest));
            forest.PositionX = positionX;
            forest.PositionY = positionY;

            // From back to front: outline -4, mountain -3, ship -2, smoke -1, forest 0, so the
            // forest covers the lower layers.
            AddChild(screenline, -4);
            AddChild(mountain, -3);
            AddChild(frameShip, -2);
            AddChild(frameSmoke, -1);
            AddChild(forest, 0);

            // The zoom's point argument is this layer's own AnchorPoint, unlike the fixed points
            // used in the other intro scenes.
            PlayZoomAnimation(10.0f, 1.1f, 1.0f, this.AnchorPoint);
            Logger.Print(GetType(), "Transitioning to the next scene...");
            ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
        }
    }
}
