/*
 * Holds one level image's placement and look, plus the sprite object found by its body index when
 * that index is not negative. This lets the loader sort images first and attach them to their game
 * objects afterwards. SortBy ranks an image by the size its body reports. AddImage marks whether
 * the sprite name is in the batch sprite sheet, then adds the sprite with the stored scale, z
 * order, opacity, position, angle and flip.
 */
using Alien.Objects;
using Cocos2D;

namespace Alien
{
    public class ImageHolder
    {
        /// <summary>
        /// Images without a body get key 0; LevelLoader sorts descending, so they follow any image
        /// whose body reports a larger size.
        /// </summary>
        public long SortBy { get { return PictureBody != null ? PictureBody.GetBody().GetSize() : 0; } }
        private readonly SpriteObject PictureBody;

        private readonly CCPoint Position;
        private readonly int BodyInt;
        private readonly string SpriteName;
        private readonly float Scale;
        private readonly float Opacity;
        private readonly int OrderZ;
        private readonly float Angle;

        private readonly bool FlipX;

        public ImageHolder(GameContents gameContents,
                           int bodyint,
                           string spritename,
                           float scale,
                           CCPoint position,
                           float opacity,
                           int orderZ,
                           float angle,
                           bool flipX)
        {
            BodyInt = bodyint;
            SpriteName = spritename;
            Scale = scale;
            Position = position;
            Opacity = opacity;
            OrderZ = orderZ;
            Angle = angle;
            FlipX = flipX;
            // A negative index means the image has no body; PictureBody then stays null and
            // AddImage does nothing for it.
            if (BodyInt > -1)
            {
                PictureBody = (SpriteObject)gameContents.GetGameObjectByRubeIndex(BodyInt);
            }
        }

        public void AddImage(GameContents gameContents)
        {
            if (PictureBody != null)
            {
                Logger.Print("LevelLoader", "game object name: " + PictureBody.Name);
                // The batch flag is set on the sprite object just before AddSprite runs, so it
                // reflects this image's sprite name.
                PictureBody.IsBatchItem = BatchNodeLayer.IsInSpriteSheet(SpriteName);
                Logger.Print("LevelLoader", "sprite sheet: " + SpriteName +
                    " Is a batch Item: " + PictureBody.IsBatchItem);
                if (PictureBody.IsBatchItem)
                {
                    Logger.Print("LevelLoader", "game object name: " + PictureBody.Name +
                        " GetFrameName: " + BatchNodeLayer.GetFrameName(SpriteName));
                }                
                PictureBody.AddSprite(SpriteName, Scale, OrderZ, Opacity, Position, Angle, FlipX);
            }
        }
    }
}
