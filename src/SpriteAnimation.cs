/*
 * Draws a horizontal row of animated sprites that share one plist sheet. Each column starts on a
 * different frame, so the columns do not animate in step. SingleRowAnimation builds the columns,
 * positions them around Center and advances all of them on one timer; SingleRowSprite wraps one
 * CCSprite and cycles its frame number; LavaAnimation fixes the sheet, the frame count and the
 * rate.
 */
using Cocos2D;

namespace Alien
{
	public class SingleRowAnimation : CCNode
	{
		private const float SkewPercentageX = .2f;

			private string Folder {
				get;
				set;
			}

			private string BaseFilename {
				get;
				set;
			}
	
			private string Plist {
				get;
				set;
			}

			private int MaxAnimationFrame {
				get;
				set;
			}

			private int NumberOfColumns {
				get;
				set;
			}

			private float FrameRate {
				get;
				set;
			}

			private bool Running {
				get;
				set;
			}

			private CCSize SpriteSize {
				get;
				set;
			}

			private CCPoint center;
	
		public CCPoint Center {
			get {
				return center;
			}
			set {
				center = value;
				CalibrateSprites();
			}
		}

		private float columnScaleInPixel;

		/// <summary>
		/// Scale is 32 divided by the value; for example, 64 gives 0.5 and 16 gives 2.
		/// </summary>
		public float ColumnScale {
			get {
				return columnScaleInPixel;
			}
			set {
				columnScaleInPixel = value;
				foreach (var sprite in Sprites) {
					sprite.Scale = 32f / columnScaleInPixel;
				}
			}
		}
	
		private SingleRowSprite[] Sprites {
			get;
			set;
		}

		/// <summary>
		/// Sprites are built here but not positioned until Center is assigned. numColumns and
		/// animMaxFrame must be at least 1, because InitSprites divides by the frame count and
		/// reads Sprites[0].
		/// </summary>
		public SingleRowAnimation (string folder, string plist, string animBaseFilename, int numColumns, int animMaxFrame, float frameRate)
		{
				Folder = folder;
				Plist = plist;
				BaseFilename = animBaseFilename;
				NumberOfColumns = numColumns;
				MaxAnimationFrame = animMaxFrame;
				FrameRate = frameRate;
		
				InitSprites ();

		}

		private void InitSprites ()
		{
				CacheManager.AddPlistTexture (Plist, Folder, RAMPriority.High, false, BodyType.Wall);
		
				Sprites = new SingleRowSprite[NumberOfColumns];
				for (int i=0; i<Sprites.Length; i++) {
						// Frames are numbered from 1; with 8 frames, columns 0 to 9 start on
						// 1,2,3,4,5,6,7,8,1,2.
						int animFrame = i % MaxAnimationFrame;
						int currentAnimFrame = animFrame + 1;
						var sprite = new SingleRowSprite (BaseFilename, currentAnimFrame, MaxAnimationFrame, Plist);
						// Skew is 20% of the frame width; for example, a width of 40 gives SkewX
						// 8.
						sprite.SkewX = sprite.ContentSize.Width * SkewPercentageX;
						Sprites [i] = sprite;
						this.AddChild (sprite);
				}
				SpriteSize = Sprites[0].ContentSize;
		}

		/// <summary>
		/// Centres the row on Center. With four columns of width W and Center.X at 0, the first
		/// column is at -1.5W; with three it is at -W. Each step is 0.98W, so neighbours overlap
		/// slightly and the row sits a little left of Center.
		/// </summary>
		private void CalibrateSprites ()
		{
				float x;
				float y;
		
				bool isEven = Sprites.Length % 2 == 0;
		
				if (isEven) {
						int lastIndex = Sprites.Length / 2;
						x = Center.X - SpriteSize.Width / 2 - (lastIndex - 1) * SpriteSize.Width;
						y = Center.Y;
				} else {
						int lastIndex = (Sprites.Length - 1) / 2;
						x = Center.X - SpriteSize.Width * lastIndex;
						y = Center.Y;
				}

				foreach (var sprite in Sprites) {
						sprite.PositionX = x;
						sprite.PositionY = y;
						x += SpriteSize.Width * 0.98f;
				}
		}

		private void Animate (float dt)
		{
				foreach (var sprite in Sprites) {
						sprite.Animate ();
				}
		}

		/// <summary>
		/// Running stops a second Start from scheduling the timer twice; nothing here stops the
		/// timer.
		/// </summary>
		public void Start ()
		{
				if (!Running) {
						this.Schedule (Animate, FrameRate);
						Running = true;
				}
		}
	}

	public class LavaAnimation : SingleRowAnimation
	{
		private const string Folder = "Volcano";
		private const string PlistFilename = "lava.plist";
		private const string BaseFilename = "lava";
		private const int AnimationFrames = 8;
		private const float AnimationFrameRate = .1f;

		public LavaAnimation (int numColumns) : base(Folder, PlistFilename, BaseFilename, numColumns, AnimationFrames, AnimationFrameRate)
		{

		}
	}

	public class SingleRowSprite : CCNode
	{
			private string BaseFilename {
				get;
				set;
			}
	
			private string Plist {
				get;
				set;
			}
	
			private int CurrentFrame {
				get;
				set;
			}

		private int MaxAnimationFrame {
			get;
			set;
		}

		private CCSprite Sprite {
			get;
			set;
		}

		/// <summary>
		/// Reports the inner sprite's size, which is the current frame's size, so the row layout
		/// uses the frame width.
		/// </summary>
		public override CCSize ContentSize {
			get {
				if (Sprite != null) {		
					return Sprite.ContentSize;
				}
				return base.ContentSize;
			}
		}

		public override float SkewX {
			get {
				return Sprite.SkewX;
			}
			set {
				Sprite.SkewX = value;
			}
		}

		public override float SkewY {
			get {
				return Sprite.SkewY;
			}
			set {
				Sprite.SkewY = value;
			}
		}

		public SingleRowSprite (string baseFilename, int initialFrame, int maxAnimFrame, string plist)
		{
				BaseFilename = baseFilename;
				CurrentFrame = initialFrame;
				MaxAnimationFrame = maxAnimFrame;
				Plist = plist;
		
				InitSprite ();
		}
	
		private void InitSprite ()
		{
				Sprite = new CCSprite ();
				UpdateFrame ();
				this.AddChild (Sprite);
		}
	
		/// <summary>
		/// Cycles from 1 to MaxAnimationFrame; with 8 frames, 8 wraps to 1.
		/// </summary>
		public void Animate ()
		{
				if (CurrentFrame < MaxAnimationFrame) {
						CurrentFrame = CurrentFrame + 1;
				} else {
						CurrentFrame = 1;
				}
				UpdateFrame ();
		}

		private void UpdateFrame ()
		{
				string spriteFilename = SpriteAnimationHelper.GetFilename (BaseFilename, CurrentFrame);
				Sprite.DisplayFrame = CacheManager.GetPListSpriteFrame (spriteFilename, Plist);
		}
	}
}
