/*
 * Wraps a Cocos2D node so game objects can hold display settings before a sprite exists and apply
 * them when attached. CMCCNodeHolder stores position, scale, opacity, flip, visibility and
 * rotation from its constructor. Subclasses supply the sprite through SetInititalSprite,
 * InitImageAttributes copies the stored values onto it, and AddToParent attaches and places the
 * node. SpriteHolder builds its sprite from a cached texture, SpriteAnimation drives numbered
 * frames from a timer registered on the parent node, and SpriteFrameAnimation reads those frames
 * from a plist sheet. Scheduling only works once ParentNode is set, by AddToParent or by
 * SetParent.
 */
using System;
using Cocos2D;

namespace Alien
{
		/// <summary>
		/// Wraps around a CCNode
		/// </summary>
		public abstract class CMCCNodeHolder
		{
				/// <summary>
				/// Stored values that reach the sprite only through InitImageAttributes and
				/// AddToParent; the public properties below act on the live sprite and do not
				/// update these.
				/// </summary>
				protected CCPoint SpritePosition;
				protected float SpriteScale;
				protected byte SpriteOpacity;
				private bool SpriteFlipX;
				private bool SpriteVisible;
				private float SpriteRotation;

				/// <summary>
				/// Makes the subclass factory's result the base node. It is called from
				/// SpriteHolder constructors, so fields of further subclasses such as
				/// SpriteFrameAnimation are not yet assigned when the factory runs.
				/// </summary>
				protected void SetInititalBaseSprite ()
				{
						basenode = SetInititalSprite ();
				}

				/// <summary>
				/// These read and write the live sprite, so a sprite must exist; the stored flip,
				/// rotation and visibility fields stay as they were.
				/// </summary>
				public bool FlipX {
						get { return Sprite.FlipX; }
						set { Sprite.FlipX = value; }
				}

				public float Rotation {
						get { return Sprite.Rotation; }
						set { Sprite.Rotation = value; }
				}

				public bool Visible {
						get { return Sprite.Visible; }
						set { Sprite.Visible = value; }
				}

				public CCSize SpriteContentSize {
						get { return Sprite.ContentSize; }
				}

				public CCRect WorldBoundingBox {
						get { return Sprite.WorldBoundingBox; }
				}

				/// <summary>
				/// The node that is added to the parent; for SpriteHolder and its subclasses,
				/// Sprite is this node cast to CCSprite.
				/// </summary>
				private CCNode basenode;

				protected CCNode BaseNode {
						get { return basenode; }
				}

				/// <summary>
				/// Does nothing here; SpriteHolder overrides it to swap the displayed frame.
				/// </summary>
				public virtual void UpdateSpriteFrame (CCSpriteFrame pFrame)
				{
				}

				/// <summary>
				/// Opacity is a fraction scaled to a byte: 1 gives 255, and 0.5 gives 127 because
				/// the cast drops the .5. Angle is in radians and is negated into degrees, so π/2
				/// becomes a rotation of -90.
				/// </summary>
				public CMCCNodeHolder (CCNode node, CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle)
				{
						basenode = node;
						SpritePosition = pos;
						SpriteScale = scale;
						SpriteOpacity = (byte)(opacity * 255);
						SpriteFlipX = flipX;
						SpriteVisible = visible;
						SpriteRotation = -1 * CCMacros.CCRadiansToDegrees (angle);
				}

				/// <summary>
				/// Same as the constructor above, with visibility on.
				/// </summary>
				public CMCCNodeHolder (CCNode node, CCPoint pos, float scale, float opacity, bool flipX, float angle) : this(node, pos, scale, opacity, flipX, true, angle)
				{
				}

				/// <summary>
				/// Adopts the node's current Cocos2D parent as ParentNode for a node attached
				/// without AddToParent; Schedule, Unschedule and RemoveFromParent all go through
				/// ParentNode.
				/// </summary>
				public void SetParent ()
				{
						if (basenode.Parent != null) {
								ParentNode = basenode.Parent;
						}
				}

		/// <summary>
		/// Leaves the base node unset; the subclass must create it with SetInititalBaseSprite.
		/// </summary>
		public CMCCNodeHolder (CCPoint pos, float scale, float opacity, bool flipX, float angle) : this(pos, scale, opacity, flipX, true, angle)
				{
				}

		public CMCCNodeHolder (CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle)
				{
						SpritePosition = pos;
						SpriteScale = scale;
						SpriteOpacity = (byte)(opacity * 255);
						SpriteFlipX = flipX;
						SpriteVisible = visible;
						SpriteRotation = -1 * CCMacros.CCRadiansToDegrees (angle);
				}

		/// <summary>
		/// Set by AddToParent or SetParent; frame timers are registered on this node rather than on
		/// the wrapped node.
		/// </summary>
		public CCNode ParentNode {
			get;
			set;
		}

				/// <summary>
				/// Writes go straight to the node and not to SpritePosition, so a later AddToParent
				/// moves the node back to the constructor position.
				/// </summary>
				public float PositionX {
						get{ return BaseNode.PositionX; }
						set{ BaseNode.PositionX = value; }
				}

				public float PositionY {
						get{ return BaseNode.PositionY; }
						set{ BaseNode.PositionY = value; }
				}

				/// <summary>
				/// Recorded by AddToParent; InitImageAttributes copies it onto the sprite.
				/// </summary>
				public int ZOrder {
						get;
						set;
				}

		protected abstract CCSprite SetInititalSprite ();

				protected abstract CCSprite Sprite { get; }

		/// <summary>
		/// ParentNode is assigned first because AddChild is called on it; the stored position is
		/// applied after adding, on every call.
		/// </summary>
		public virtual void AddToParent (CCNode parent, int zorder)
		{
						ParentNode = parent;
						ZOrder = zorder;
						ParentNode.AddChild (BaseNode, ZOrder);
            CCLog.Log("Set Position: " + SpritePosition.ToString());
						BaseNode.SetPosition (SpritePosition.X, SpritePosition.Y);
				}

		/// <summary>
		/// Requires ParentNode; cleanup is passed on to Cocos2D, where true also stops the node's
		/// actions and scheduled callbacks.
		/// </summary>
		public virtual void RemoveFromParent (bool cleanup)
		{
			ParentNode.RemoveChild(BaseNode, cleanup);
		}

				/// <summary>
				/// FadeOut and FadeIn run a CCFadeTo on the base node toward opacity 0 or 255 over
				/// fadetime seconds; the node stays attached.
				/// </summary>
				public void FadeOut (float fadetime)
				{
						CCFadeTo fadeOut = new CCFadeTo (fadetime, 0);
						BaseNode.RunAction (fadeOut);
				}

				public void FadeIn (float fadetime)
				{
						CCFadeTo fadeIn = new CCFadeTo (fadetime, 255);
						BaseNode.RunAction (fadeIn);
				}

				/// <summary>
				/// Registers the callback on ParentNode, so the call is skipped silently until
				/// AddToParent or SetParent has set it; SpriteAnimation's frame timer depends on
				/// this.
				/// </summary>
				public void Schedule (Action<float> selector, float interval)
				{
						if (ParentNode != null) {
								ParentNode.Schedule (selector, interval);
						}
				}

				/// <summary>
				/// Removes the callback only when given the same delegate that was passed to
				/// Schedule.
				/// </summary>
				public void Unschedule (Action<float> selector)
				{
						if (ParentNode != null) {
								ParentNode.Unschedule (selector);
						}
				}

		public void StopAllActions ()
		{
			basenode.StopAllActions();
		}
		/// <summary>
		/// Copies the stored display values onto the sprite. It does nothing while there is no
		/// sprite, so it has to run again once the sprite exists, as SpriteHolder.AddToParent does.
		/// </summary>
		protected virtual void InitImageAttributes() {
			if (Sprite != null) {
				Sprite.Scale = SpriteScale;
				Sprite.Opacity = SpriteOpacity;
				Sprite.FlipX = SpriteFlipX;
				Sprite.Rotation = SpriteRotation;
				Sprite.Visible = SpriteVisible;
				Sprite.ZOrder = ZOrder;
			}
		}
	}

		/// <summary>
		/// A holder whose base node is a CCSprite made from a cached texture named by
		/// SpriteFileName.
		/// </summary>
		public class SpriteHolder : CMCCNodeHolder
		{
		protected override CCSprite Sprite {
			get { return (CCSprite) BaseNode; }
		}

			protected string SpriteFileName {
				get;
				private set;
			}

				/// <summary>
				/// Creates the sprite at once but does not apply the stored scale, opacity and
				/// other values; that happens in AddToParent.
				/// </summary>
				public SpriteHolder (string spritefilename, CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle) : base(pos, scale, opacity, flipX, visible, angle)
				{
						SpriteFileName = spritefilename;
						SetInititalBaseSprite ();
				}

				public SpriteHolder (string spritefilename, CCPoint pos, float scale, float opacity, bool flipX, float angle) : base(pos, scale, opacity, flipX, angle)
				{
						SpriteFileName = spritefilename;
						SetInititalBaseSprite ();
				}

				/// <summary>
				/// Uses a sprite supplied by the caller as the base node and applies the stored
				/// values to it at once.
				/// </summary>
				public SpriteHolder (CCSprite sprite, string spritefilename, CCPoint pos, float scale, float opacity, bool flipX, float angle) : base(sprite, pos, scale, opacity, flipX, angle)
				{
						SpriteFileName = spritefilename;
						if (Sprite != null) {
								InitImageAttributes ();
						}
				}
		
				/// <summary>
				/// Looks the texture up by file name in CacheManager each time it is called.
				/// </summary>
				protected override CCSprite SetInititalSprite ()
				{
						return new CCSprite (CacheManager.GetTexture (SpriteFileName));
				}

				public override void UpdateSpriteFrame (CCSpriteFrame pFrame)
				{
						Sprite.DisplayFrame = pFrame;
				}

				/// <summary>
				/// Creates the sprite if none exists, then applies the stored values. This runs
				/// before base.AddToParent records the new zorder, so the ZOrder copied to the
				/// sprite is the earlier value; AddChild then uses the new one.
				/// </summary>
				public override void AddToParent (CCNode parent, int zorder)
				{
						if (Sprite == null) {
								SetInititalBaseSprite ();
						}
            InitImageAttributes();
						base.AddToParent (parent, zorder);
				}
		}

    /// <summary>
    /// For animations that are simple and uses many frames
    /// </summary>
		public abstract class SpriteAnimation : SpriteHolder
		{
				/// <summary>
				/// Frames are numbered from 1. CurrentFrameNumber holds the next frame to draw, not
				/// the one on screen.
				/// </summary>
				private const int FirstFrameNumber = 1;

		/// <summary>
		/// SpriteFrameAnimation reports Zero here until its first frame is loaded.
		/// </summary>
		public abstract CCSize Size{
			get;
		}

				/// <summary>
				/// Called on every timer tick with the frame number to display.
				/// </summary>
				protected abstract void OnUpdateSprite (CCSprite sprite, string spriteBaseName, int currentFrameNum);

				public CCPoint AnchorPoint {
						get {
								if (Sprite != null) {
										return Sprite.AnchorPoint;
								}
								return CCPoint.Zero;
						}
						set {
								if (Sprite != null) {
										Sprite.AnchorPoint = value;
								}
						}
				}

				/// <summary>
				/// Declared again here with a null check: it returns 0, and ignores writes, while
				/// there is no sprite.
				/// </summary>
				public float Rotation {
						get {
								if (Sprite != null) {
										return Sprite.Rotation;
								}
								return 0;
						}
						set {
								if (Sprite != null) {
										Sprite.Rotation = value;
								}
						}
				}

				protected int CurrentFrameNumber {
						get;
						set;
				}

				protected float Interval {
						get;
						set;
				}

				protected int NumberOfFrames {
						get;
						set;
				}

				protected bool RepeatAnimationOnFinish {
						get;
						set;
				}

				/// <summary>
				/// Read only by AddToParent, which starts the animation when this is true.
				/// </summary>
				private bool StartOnEnter;

				public bool RemoveWhenFinished {
						get;
						set;
				}

				/// <summary>
				/// Length of one pass; for example, 8 frames at 0.1 s is 0.8 s.
				/// </summary>
				public float TotalLoopTime {
						get {
								return NumberOfFrames * Interval;
						}
				}

				/// <summary>
				/// Invoked each time a pass ends, before the repeat or the removal.
				/// </summary>
				public delegate void OnFinishAnimation ();

				protected OnFinishAnimation Selector {
						get;
						set;
				}

				/// <summary>
				/// Starts only after base.AddToParent has set ParentNode, which the frame timer
				/// needs.
				/// </summary>
				public override void AddToParent (CCNode parent, int zorder)
				{
						base.AddToParent (parent, zorder);
						if (StartOnEnter) {
								StartAnimation ();
						}
			}

		/// <summary>
		/// The base constructor creates the sprite before the fields below are set, so
		/// SetInititalSprite overrides run without them.
		/// </summary>
		protected SpriteAnimation (string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : base(spritefilename, pos, scale, opacity, flipX, visible, angle)
				{
						CurrentFrameNumber = FirstFrameNumber;
						NumberOfFrames = numOfFrames;
						Interval = interval;
						StartOnEnter = startonenter;
						RepeatAnimationOnFinish = repeat;
						RemoveWhenFinished = removewhenfinished;
						Selector = selector;
				}

		protected SpriteAnimation (CCSprite sprite, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : base(sprite, spritefilename, pos, scale, opacity, flipX, angle)
				{
						CurrentFrameNumber = FirstFrameNumber;
						NumberOfFrames = numOfFrames;
						Interval = interval;
						StartOnEnter = startonenter;
						RepeatAnimationOnFinish = repeat;
						RemoveWhenFinished = removewhenfinished;
						Selector = selector;
				}

				/// <summary>
				/// Restarts from frame 1 and schedules Start every Interval seconds on the parent;
				/// with no parent yet nothing is scheduled and no frames play.
				/// </summary>
				public void StartAnimation ()
				{
						CurrentFrameNumber = 1;
						this.Schedule (Start, Interval);
				}

				private void Start (float dt)
				{              
						// The finish check runs one tick after the last frame is shown, so the
						// final frame stays up for a full interval; a repeat shows frame 1 on that
						// same tick.
						if (CurrentFrameNumber > NumberOfFrames) {
								OnAnimationFinished ();
								if (!RepeatAnimationOnFinish) {
										return;
								}
						}
                        OnUpdateSprite(Sprite, SpriteFileName, CurrentFrameNumber);
						CurrentFrameNumber++;
				}

		/// <summary>
		/// CurrentFrameNumber already points past the frame last drawn, so this draws the following
		/// frame.
		/// </summary>
		public void RefreshCurrentFrame()
		{
            OnUpdateSprite(Sprite, SpriteFileName, CurrentFrameNumber);
		}

				/// <summary>
				/// Example with 3 frames and no repeat: ticks draw frames 1, 2 and 3, and the
				/// fourth tick calls this. The callback fires, the timer is removed and, when
				/// RemoveWhenFinished is set, the node is detached with cleanup.
				/// </summary>
				protected virtual void OnAnimationFinished ()
				{
                    if (Selector != null) { Selector(); }
						if (RepeatAnimationOnFinish) {
								Repeat ();
						} else {
                    Unschedule(Start);
								if (RemoveWhenFinished) {
										RemoveFromParent (true);
								}
						}
				}

				/// <summary>
				/// Only resets the counter; the timer keeps running.
				/// </summary>
				public void Repeat ()
				{
						CurrentFrameNumber = 1;
				}

				/// <summary>
				/// Clears repeat permanently, so the finish path fires the callback, unschedules
				/// the timer and may remove the node at once; a later StartAnimation then plays a
				/// single pass.
				/// </summary>
				public void Finish ()
				{
						RepeatAnimationOnFinish = false;
						OnAnimationFinished ();
				}

				/// <summary>
				/// Forwards to the sprite; ignored when there is none.
				/// </summary>
				public void RunAction (CCAction action)
				{
						if (Sprite != null) {
								Sprite.RunAction (action);
						}
				}
		}

		/// <summary>
		/// Plays frames named from SpriteFileName plus a frame number, taken from a plist sprite
		/// sheet loaded through CacheManager.
		/// </summary>
		public class SpriteFrameAnimation : SpriteAnimation
		{
			private string PListFile;

			private CCSpriteFrame FirstFrame {
				get;
				set;
			}

		/// <summary>
		/// Uses the first frame's untrimmed original size.
		/// </summary>
		public override CCSize Size {
			get {
				if (FirstFrame == null) {
					return CCSize.Zero;
				}
				return FirstFrame.OriginalSize;
			}
		}

			/// <summary>
			/// spriteBaseName is SpriteFileName, passed in by SpriteAnimation.Start.
			/// </summary>
			protected override void OnUpdateSprite (CCSprite sprite, string spriteBaseName, int currentFrameNum)
			{
					sprite.DisplayFrame = GetSpriteFrame (spriteBaseName, currentFrameNum);
			}

			/// <summary>
			/// During base construction FirstFrame is still null, so this yields an empty sprite
			/// that the constructors below fill.
			/// </summary>
			protected override CCSprite SetInititalSprite ()
			{
					if (FirstFrame == null) {
							return new CCSprite ();
					}
					return new CCSprite (FirstFrame);
			}

		/// <summary>
		/// The file name serves as both the sheet name and the frame name, with scale 1, full
		/// opacity, no flip, angle 0, a single pass, a start on attach and removal when done.
		/// </summary>
		public SpriteFrameAnimation (string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, bool visible, OnFinishAnimation selector) : this(spritefilename, spritefilename, folder, numOfFrames, interval, pos, 1.0f, 1.0f, false, visible, 0.0f, false, true, true, selector)
		{
		}

		public SpriteFrameAnimation (string spritebasefilename, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, bool visible, OnFinishAnimation selector) : this(spritebasefilename, spritefilename, folder, numOfFrames, interval, pos, 1.0f, 1.0f, false, visible, 0.0f, false, true, true, selector)
		{
		}

		public SpriteFrameAnimation (string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : this(spritefilename, spritefilename, folder, numOfFrames, interval, pos, scale, opacity, flipX, visible, angle, repeat, startonenter, removewhenfinished, selector)
		{
		}

		public SpriteFrameAnimation (CCSprite sprite, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : this(sprite, spritefilename, spritefilename, folder, numOfFrames, interval, pos, scale, opacity, flipX, angle, repeat, startonenter, removewhenfinished, selector)
		{
		}

		/// <summary>
		/// spritebasefilename selects the sheet, while frame names come from SpriteFileName; frame
		/// 1 is shown at once on the supplied sprite.
		/// </summary>
		public SpriteFrameAnimation (CCSprite sprite, string spritebasefilename, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : base(sprite, spritefilename, folder, numOfFrames, interval, pos, scale, opacity, flipX, angle, repeat, startonenter, removewhenfinished, selector)
			{
				PListFile = SpriteAnimationHelper.GetPListPath (folder, spritebasefilename);
				CacheManager.AddPlistTexture (spritebasefilename, folder, RAMPriority.High, true, BodyType.Wall);
				FirstFrame = CacheManager.GetPListSpriteFrame (SpriteAnimationHelper.GetFilename (SpriteFileName, 1), PListFile);
				sprite.DisplayFrame = FirstFrame;
			}

		public SpriteFrameAnimation (string spritebasefilename, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, float scale, float opacity, bool flipX, bool visible, float angle, bool repeat, bool startonenter, bool removewhenfinished, OnFinishAnimation selector) : base(spritefilename, folder, numOfFrames, interval, pos, scale, opacity, flipX, visible, angle, repeat, startonenter, removewhenfinished, selector)
			{
				PListFile = SpriteAnimationHelper.GetPListPath (folder, spritebasefilename);
				CacheManager.AddPlistTexture (spritebasefilename, folder, RAMPriority.High, true, BodyType.Wall);
				FirstFrame = CacheManager.GetPListSpriteFrame (SpriteAnimationHelper.GetFilename (SpriteFileName, 1), PListFile);
				// The base constructor built the sprite before FirstFrame was loaded.
				Sprite.DisplayFrame = FirstFrame;
			}
		
			/// <summary>
			/// Each call looks the frame up by name in the cached sheet.
			/// </summary>
			private CCSpriteFrame GetSpriteFrame (string spriteBaseName, int frameNum)
			{
					return CacheManager.GetPListSpriteFrame (SpriteAnimationHelper.GetFilename (spriteBaseName, frameNum), PListFile);
			}

		}

		/// <summary>
		/// Loops forever: repeat is on, the node is never removed and there is no finish callback.
		/// </summary>
		public class SpriteFrameRepeatAnimation : SpriteFrameAnimation
		{
				public SpriteFrameRepeatAnimation (string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, bool visible) : base(spritefilename, folder, numOfFrames, interval, pos, 1.0f, 1.0f, false, visible, 0.0f, true, true, false, null)
				{
				}

				public SpriteFrameRepeatAnimation (string basespritefilename, string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, bool visible) : base(basespritefilename, spritefilename, folder, numOfFrames, interval, pos, 1.0f, 1.0f, false, visible, 0.0f, true, true, false, null)
				{
				}

				/// <summary>
				/// Same, but startOnEnter false leaves the start to an explicit StartAnimation
				/// call.
				/// </summary>
				public SpriteFrameRepeatAnimation (string spritefilename, string folder, int numOfFrames, float interval, CCPoint pos, bool visible, bool startOnEnter) : base(spritefilename, folder, numOfFrames, interval, pos, 1.0f, 1.0f, false, visible, 0.0f, true, startOnEnter, false, null)
				{
				}
		}
}
