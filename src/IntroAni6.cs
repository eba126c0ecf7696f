/*
 * Builds the sixth intro scene: outline and body stills centred on the window, a looping alien
 * sheet, and a spark sheet placed from the alien frame's size, under a zoom and a timed hand-off
 * to the next scene. The two frame sheets are registered in OnLoadSpriteFrames and freed in
 * OnExit. The alien and spark are positioned from frame 1's content size, not from the window, so
 * their placement follows the art.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Cocos2D;

namespace Alien
{
    public class IntroAni6 : IntroBase
    {
        private const string FilenameBody = "intro6_body";
        private const string FilenameOutline = "intro6_outline";

        private const string BaseFilenameAlien = "intro6_alien";
        private const string BaseFilenameSpark = "intro6_spark";

        private const int AlienMaxFrame = 4;
        private const int SparkMaxFrame = 3;

        /* Override */
        public override List<string> OnLoadSprites(List<string> spriteNames)
        {
            // Both stills are added to the list that the base loads.
            spriteNames.Add(IntroBase.GetImagePath(FilenameBody));
            spriteNames.Add(IntroBase.GetImagePath(FilenameOutline));

            return spriteNames;
        }

        /* Override */
        public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames)
        {
            // Registered in CacheManager only; the dictionary is returned unchanged.
            CacheManager.AddPlistTexture(BaseFilenameAlien, IntrosFolder, RAMPriority.High, false, BodyType.Wall);
            CacheManager.AddPlistTexture(BaseFilenameSpark, IntrosFolder, RAMPriority.High, false, BodyType.Wall);

            return spriteFrameNames;
        }

        /* Override */
        public override void OnExit()
        {
            base.OnExit();

            // Must mirror the two registrations above.
            CacheManager.RemovePList(BaseFilenameAlien, IntrosFolder);
            CacheManager.RemovePList(BaseFilenameSpark, IntrosFolder);
        }

        public override void OnEnter()
        {
            base.OnEnter();

            CCSize ccWinSize = CCDirector.SharedDirector.WinSize;
            float positionX = ccWinSize.Width / 2;
            float positionY = ccWinSize.Height / 2;

            CCSprite outline = GetSpriteFromImage(GetImagePath(FilenameOutline));
            outline.PositionX = positionX;
            outline.PositionY = positionY;

            CCSprite body = GetSpriteFromImage(GetImagePath(FilenameBody));
            body.PositionX = positionX;
            body.PositionY = positionY;

            /* Alien */
            CCSprite spriteFrameAlien = CacheManager.GetSpriteFromPListFrame(SpriteAnimationHelper.GetFilename(BaseFilenameAlien, 1), SpriteAnimationHelper.GetPListPath(IntrosFolder, BaseFilenameAlien));
            float spriteFrameAlienWidth = spriteFrameAlien.ContentSize.Width;
            float spriteFrameAlienHeight = spriteFrameAlien.ContentSize.Height;
            float halfSpriteFrameAlienWidth = spriteFrameAlienWidth / 2;
            float halfSpriteFrameAlienHeight = spriteFrameAlienHeight / 2;

            // For a 200x100 frame the alien sits at (98, 50).
            float alienX = spriteFrameAlienWidth * 0.49f;
            float alienY = spriteFrameAlienHeight / 2;
            CCPoint alienCoord = new CCPoint(alienX, alienY);

            SpriteFrameRepeatAnimation frameAlien = new SpriteFrameRepeatAnimation(BaseFilenameAlien, IntrosFolder, AlienMaxFrame, AnimationInterval, alienCoord, true, true);

            /* Spark */
            float sparkX = (alienX + halfSpriteFrameAlienWidth) * 0.8821f;
            float sparkY = (alienY + halfSpriteFrameAlienHeight) * 0.8604f;
            CCPoint sparkCoord = new CCPoint(sparkX, sparkY);

            SpriteFrameRepeatAnimation frameSpark = new SpriteFrameRepeatAnimation(BaseFilenameSpark, IntrosFolder, SparkMaxFrame, AnimationInterval, sparkCoord, true, true);

            // Starts the zoom before the children are added.
            PlayZoomAnimation(10.0f, 0.9f, 1.0f, new CCPoint(0.6f, 0.6f));
            // Outline at -2 and body at -1; alien and spark share the default z and draw in the
            // order they are added, spark last.
            AddChild(outline, -2);
            AddChild(body, -1);
            AddChild(frameAlien);
            AddChild(frameSpark);

            // Moves on to the next scene after MediumDurationSeconds.
            ScheduleOnce(IntroManager.Instance.MakeTransition, MediumDurationSeconds);
        }
    }
}
