/*
 * Shared game constants: asset folder names, enums for levels, music, images, sounds, body kinds
 * and directions, and settings for physics scale, frame timing, draw depth and layer tags.
 */
using Microsoft.Xna.Framework;

namespace Alien
{
	#region enumerations

	public static class AssetFolder{
		public const string Forest = "Forest";
        public const string Ice = "Ice";
        public const string Volcano = "Volcano";
        public const string Desert = "Desert";
        public const string Machine = "Machine";
	}

	/// <summary>
	/// Level.
	/// </summary>
	public enum Level
	{
		/// <summary>
		/// None is zero, so playable levels run from Forest as 1 to Machine as 5.
		/// </summary>
		None = 0,
		Forest,
		Ice,
		Volcano,
		Desert,
		Machine
	}

	/// <summary>
	/// Back ground music.
	/// </summary>
	public enum BackGroundMusic
	{
		None = 0,
		BirdsBG,
		WindBG,
		DesertBG,
		VolcanoBG,
		MachineBG,
		Intro,
		Title
	}


	/// <summary>
	/// Image type.
	/// </summary>
	public enum ImageType
	{
		None = 0,
		Hills,
		Sky,
		GameObject
	}

	public enum RAMPriority
	{
		Low=0,
		Medium,
		High
	}

	public enum ImpactSound
	{
		None=0,
		Wood,
		Grass,
		IceBreakBig,
		IceBreakMed,
		IceBreakSmall,
		Snow,
		Ice,
		Sand,
		Stone,
		Metal
	}

	/// <summary>
	/// Each ChangeTo value sits one above its BackGroundMusic match, e.g. ChangeToBirdsBG is 2
	/// where BirdsBG is 1.
	/// </summary>
	public enum BackGroundMusicCommand
	{
		Silence=0,
		KeepCurrent,
		ChangeToBirdsBG,
		ChangeToWindBG,
		ChangeToDesertBG,
		ChangeToVolcanoBG,
		ChangeToMachineBG,
		ChangeToIntro,
		ChangeToTitle
	}

	public enum SpecialMoveDirection
	{
		Left = 0,
		Right = 1
	}

	public enum BodyType
	{
		None = 0,
		Wall,
		Border,
		Mover,
		ZoomZone,
		ActionTrigger,
		Hitter,
		BreakableIceWall,
		BreakableWallPiece,
		BreakableIcicle,
		Icicle,
		IcicleRoof,
		Rock,
		Crystal,
		Fragment,
		Character,
		SnowBall,
		VolcanoLava,
		VolcanoVentTrigger,
		VolcanoVentPulse,
		VolcanoPassage,
		InvisibleContainer,
		Twister,
		StickyWall,
		NullObject,
		SensorMover,
		Escalator,
		SensorMoverStop,
		Gear,
		Quicksand
	}

	public enum TravelTowards
	{
		Top = 0,
		Bottom = 1,
		Left = 2,
		Right = 3
	}

	#endregion
	/// <summary>
	/// Game constants.
	/// </summary>
	public static class Constants
	{
		#region Constant Variables
		/// <summary>
		/// Converts between pixels and Box2D meters; a 64-pixel sprite spans 2 meters.
		/// </summary>
		public const float PtmRatio = 32; // 32 pixels = 1 meter
		public const string AdMobId = "YOUR_ADMOB_AD_UNIT_ID";
		public const float IntroAnimationInterval = 0.1f;
		/// <summary>
		/// About 1/48 of a second per frame, against 0.1 seconds for the intro.
		/// </summary>
		public const float GameAnimationInterval = 0.020833334f;

		/// <summary>
		/// Cocos2D draws higher z-orders in front, so the character at 200 sits above the front
		/// frame batch at 151 and the game contents at 0.
		/// </summary>
		public const int DepthCharacter = 200;
		public const int DepthGameContents = 0;

		public const int DepthBatchNodeFrameBack = 0;
		public const int DepthBatchNodeFrameFront = 151;

		public const int DepthGameInFront = 1;

		public const int LayerTagGameLoading = 2;
		#endregion
	}
}
