/*
 * Builds the end-of-stage scoreboard in the constructor. It computes the score and medal rank from
 * the StageStats, then lays out the mission status, crystal count, an optional fainted alien and a
 * button menu, all placed relative to the score panel sprite. When the stage was cleared it also
 * saves the medal count. After the entering transition finishes, medals appear one by one with a
 * fade, a shrink, a star particle burst and a sound, each timed by ScheduleOnce delays. The menu
 * handlers either reload a stage through GameLoader or move to the game menu, updating GameData on
 * the way.
 */
namespace Alien {
	using System.Collections.Generic;
	using Cocos2D;

	public class ScoreboardLayer : CacheManagedCCLayer {
		// Filenames.
		private const string FilenameBgDark = "scoreboard_bg_dark";
		private const string FilenameBgLight = "scoreboard_bg_light";
		private const string FilenameAlienFainted = "scoreboard_alien_fainted";
		private const string FilenameMedal = "scoreboard_medal";
		private const string FilenameMissionCleared = "scoreboard_mission_cleared";
		private const string FilenameMissionFailed = "scoreboard_mission_failed";
		private const string FilenamePlayNextStage = "scoreboard_play_next_stage";
		private const string FilenameReplayStage = "scoreboard_replay_stage";
		private const string FilenameScoreArea = "scoreboard_score_area";
		private const string FilenameScorePanel = "scoreboard_score_panel";
		private const string FilenameStar = "star";
		public const string FilenameMultiplicationSign = "scoreboard_multiplication_sign";
		
		// DrawOrder.
		// Background.
		private const int BackgroundOrderZ = -6;
		private const int ScorePanelOrderZ = -5;
		private const int MissionStatusOrderZ = -4;
		
		private const int ScoreAreaOrderZ = -4;
		private const int CrystalInScoreAreaOrderZ = -3;
		private const int MultiplicationSignInScoreAreaOrderZ = -3;
		private const int CountInScoreAreaOrderZ = -3;
		private const int FaintedAlienOrderZ = -2;
		private const int MenuOrderZ = -2;
		private const int ExplosionOrderZ = -1;
		private const int MenuItemOrderZ = 0;
		private const int MedalOrderZ = 0;
		
		/// <summary>
		/// Gap between neighbouring medals, added on top of their half widths in CreateMediumMedal
		/// and CreateLargeMedal.
		/// </summary>
		private const int MedalSpace = 37;
		/// <summary>
		/// Each later medal's Y is the previous one's times this ratio; for example 200 becomes
		/// 205, then about 210.1.
		/// </summary>
		private const float MedalHeightIncrementRatio = 1.025f;
		/// <summary>
		/// Length of a medal's fade and shrink, also used as the spacing between successive medals
		/// and as the first-run start delay.
		/// </summary>
		private const float MedalEnterDuration = 0.5f;

		/// <summary>
		/// Crystal icon, multiplication sign and count digits are all drawn at 60% of their image
		/// size.
		/// </summary>
		private const float ScoreAreaElementScale = 0.6f;

		private CCSprite scorePanelSprite;
		private CCSprite scoreAreaSprite;
		private CCSprite scoreAreaCrystalSprite;
		private CCSprite multipSignSprite;
		private CCSprite smallMedalSprite;
		private CCSprite mediumMedalSprite;
		private CCSprite largeMedalSprite;
		private CCSprite StarSprite;
		
		/// <summary>
		/// Static, so it spans all scoreboard instances: only the first scoreboard shown in the
		/// process waits the longer delay before its medals.
		/// </summary>
		private static bool FirstRun = true;

		private int TrophySoundCount {
			get;
			set;
		}
		
		#region Properties
		
		/// <summary>
		/// Ranges from 0 to 3, because both larger medals also require Cleared; for example,
		/// cleared with silver but not gold gives 2.
		/// </summary>
		private int MedalsCount {
			get {
				int medalsCount = 0;
				medalsCount += (Cleared) ? 1 : 0;
				medalsCount += (HasMediumMedal) ? 1 : 0;
				medalsCount += (HasLargeMedal) ? 1 : 0;
				return medalsCount;
			}
		}
		
		/// <summary>
		/// Guards OnEnterTransitionDidFinish so medals are scheduled at most once per instance,
		/// even when the layer is entered again.
		/// </summary>
		private bool MedalAdded {
			get;
			set;
		}
		
		private bool Cleared {
			get;
			set;
		}
		
		private int CrystalsCollected {
			get;
			set;
		}
		
		private int Score {
			get;
			set;
		}
		
		private bool HasMediumMedal {
			get;
			set;
		}
		
		private bool HasLargeMedal {
			get;
			set;
		}
		
		private GameData Data {
			get;
			set;
		}
		
		#endregion
		
		#region Base overrides
		
		/// <summary>
		/// Appends this layer's image paths to the list it is given and returns that same list.
		/// </summary>
		public override List<string> OnLoadSprites(List<string> spriteNames) {
			spriteNames.Add(GetImagePath(FilenameAlienFainted));
			spriteNames.Add(GetImagePath(FilenameMedal));
			spriteNames.Add(GetImagePath(FilenameMissionCleared));
			spriteNames.Add(GetImagePath(FilenameMissionFailed));
			spriteNames.Add(GetImagePath(FilenamePlayNextStage));
			spriteNames.Add(GetImagePath(FilenameReplayStage));
			spriteNames.Add(GetImagePath(FilenameScoreArea));
			spriteNames.Add(GetImagePath(FilenameScorePanel));
			
			spriteNames.Add(GetImagePath(FilenameMultiplicationSign));
			spriteNames.Add(GetImagePath(FilenameStar));
			
			return spriteNames;
		}
		
		/// <summary>
		/// No sprite frames are needed, so the dictionary is returned unchanged.
		/// </summary>
		public override Dictionary<string, int> OnLoadSpriteFrames(Dictionary<string, int> spriteFrameNames) {
			return spriteFrameNames;
		}
		
		#endregion
		
		public override void OnEnterTransitionDidFinish() {
			base.OnEnterTransitionDidFinish();
			if (!MedalAdded) {
				// The first scoreboard of the process starts its medals after 0.5 s; later ones
				// start after 0.1 s.
				float delay = 0.1f;
				if (FirstRun) {
					FirstRun = false;
					delay = MedalEnterDuration;
				}
				ScheduleOnce(AddMedals, delay);
				MedalAdded = true;
			}
		}
		
		/// <summary>
		/// Order matters here: Cleared must be set before CalculateScore, which ranks using it, and
		/// the score panel must exist before the steps that position against it.
		/// </summary>
		public ScoreboardLayer(StageStats stats) {
			Cleared = stats.FragmentCollected;
			CalculateScore(stats);
			CrystalsCollected = stats.CrystalsCollected;
			Data = GameData.SharedData;
			
			CCSize winSize = CCDirector.SharedDirector.WinSize;
			var winWidth = winSize.Width;
			var winHeight = winSize.Height;
			
			AddBackground(winWidth, winHeight);
			
			AddScorePanel(winWidth, winHeight);
			AddMissionStatus();
			AddScoreArea();
			AddFaintedAlien();
			AddMenu();
			
			// Only a cleared stage saves its medal count and updates stage data.
			if (Cleared) {
				OnCleared();
			}

			CCLog.Log("Load The Ad");
			Program.LoadAd();
			
			LoadAssetsIntoCache();
		}
		
		private void CalculateScore(StageStats stats) {
			// For example, 10 crystals at 100 points plus 30 seconds left at 10 points gives 1300.
			Score = stats.CrystalsCollected * stats.PointsPerCrystal + stats.TimeLeftSeconds * stats.PointsPerSecond;
			CCLog.Log("Score:" + Score);
			CalculateRank(stats.PointsForSilver, stats.PointsForGold);
		}
		
		/// <summary>
		/// A score equal to a threshold earns that medal; an uncleared stage earns neither,
		/// whatever its score.
		/// </summary>
		private void CalculateRank(int silverScore, int goldScore) {
			HasMediumMedal = Cleared && (Score >= silverScore);
			HasLargeMedal = Cleared && (Score >= goldScore);
		}
		
		private void AddBackground(float winWidth, float winHeight) {
			CCSprite backgroundSprite = GetSpriteFromImage(GetImagePath(FilenameBgDark));
			backgroundSprite.PositionX = winWidth / 2;
			backgroundSprite.PositionY = winHeight / 2;
			AddChild(backgroundSprite, BackgroundOrderZ);
		}
		
		private void AddScorePanel(float winWidth, float winHeight) {
			scorePanelSprite = GetSpriteFromImage(GetImagePath(FilenameScorePanel));
			scorePanelSprite.PositionX = winWidth / 2;
			// Top-aligned: the panel's center sits half its height below the window top.
			scorePanelSprite.PositionY = winHeight - scorePanelSprite.ContentSize.Height / 2;
			AddChild(scorePanelSprite, ScorePanelOrderZ);
		}
		
		private void AddMissionStatus() {
			string missionSpriteFilename = Cleared ? FilenameMissionCleared : FilenameMissionFailed;
			
			var missionStatusSprite = GetSpriteFromImage(GetImagePath(missionSpriteFilename));
			// These offsets scale with the panel's position, not its size; a panel centered at x
			// 400 puts the status at x 440.
			missionStatusSprite.PositionX = scorePanelSprite.PositionX + scorePanelSprite.PositionX * 0.1f;
			missionStatusSprite.PositionY = scorePanelSprite.PositionY + scorePanelSprite.PositionY * 0.225f;
			AddChild(missionStatusSprite, MissionStatusOrderZ);
		}
		
		private void AddScoreArea() {
			scoreAreaSprite = GetSpriteFromImage(GetImagePath(FilenameScoreArea));
			// Placed left of the panel center by 0.325 of the panel width, and above it by the
			// score area's own height divided by 3.25.
			scoreAreaSprite.PositionX = scorePanelSprite.PositionX - scorePanelSprite.ContentSize.Width * 0.325f;
			scoreAreaSprite.PositionY = scorePanelSprite.PositionY + scoreAreaSprite.ContentSize.Height / 3.25f;
			AddChild(scoreAreaSprite, ScoreAreaOrderZ);
			
			// These three calls must run in this order, since each one positions itself from the
			// sprite placed just before it.
			AddCrystalInScoreArea();
			AddMultiplicationSignInScoreArea();
			AddCountInScoreArea();
		}
		
		private void AddCrystalInScoreArea() {
			scoreAreaCrystalSprite = GetSpriteFromImage(GetImagePath(StageStatsLayer.FilenameCrystal));
			// Uses the scaled width over 1.5; a 60-wide crystal at 0.6 scale sits 24 to the right
			// of the score area center.
			var offsetX = scoreAreaCrystalSprite.ContentSize.Width * ScoreAreaElementScale / 1.5f;
			scoreAreaCrystalSprite.Scale = ScoreAreaElementScale;
			scoreAreaCrystalSprite.PositionX = scoreAreaSprite.PositionX + offsetX;
			scoreAreaCrystalSprite.PositionY = scoreAreaSprite.PositionY;
			AddChild(scoreAreaCrystalSprite, CrystalInScoreAreaOrderZ);
		}

		private void AddMultiplicationSignInScoreArea() {
			multipSignSprite = GetSpriteFromImage(GetImagePath(FilenameMultiplicationSign));
			multipSignSprite.Scale = ScoreAreaElementScale;
			// Placed left of the crystal: back by the crystal's scaled width over 2.25, then by
			// half of its own unscaled width.
			multipSignSprite.PositionX = scoreAreaCrystalSprite.PositionX
				- (scoreAreaCrystalSprite.ContentSize.Width * ScoreAreaElementScale / 2.25f)
				- multipSignSprite.ContentSize.Width / 2f;
			multipSignSprite.PositionY = scoreAreaSprite.PositionY;
			AddChild(multipSignSprite, MultiplicationSignInScoreAreaOrderZ);
		}
		
		private void AddCountInScoreArea() {
			var countNumbers = NumberSprite.GetNumberWithFourDigits(CrystalsCollected);
			countNumbers.DigitScale = ScoreAreaElementScale;
			// The center is chosen so the number ends at the multiplication sign's left edge,
			// measured with the sign's unscaled width.
			countNumbers.CenterX = multipSignSprite.PositionX - multipSignSprite.ContentSize.Width / 2 - countNumbers.Width / 2;
			countNumbers.CenterY = scoreAreaSprite.PositionY;
			AddChild(countNumbers, CountInScoreAreaOrderZ);
		}
		
		private void AddFaintedAlien() {
			// Shown only for a failed stage, near the panel's lower-left corner, inset by 10% of
			// the panel width and 7.5% of its height.
			if (!Cleared) {
				float scorePanelWidth = scorePanelSprite.ContentSize.Width;
				float scorePanelHeight = scorePanelSprite.ContentSize.Height;
				
				var alienSprite = GetSpriteFromImage(Cleared ? null : GetImagePath(FilenameAlienFainted));
				alienSprite.PositionX = scorePanelSprite.PositionX - scorePanelWidth / 2 + scorePanelWidth * 0.1f;
				alienSprite.PositionY = scorePanelSprite.PositionY - scorePanelHeight / 2 + scorePanelHeight * 0.075f;
				AddChild(alienSprite, FaintedAlienOrderZ);
			}
		}
		
		private void AddMenu() {
			float scorePanelWidth = scorePanelSprite.ContentSize.Width;
			float scorePanelHeight = scorePanelSprite.ContentSize.Height;
			
			CCMenu menu = new CCMenu();
			// The menu origin sits on the panel's bottom edge, 10% of the panel width in from its
			// right edge; items are then placed at negative X offsets from that point.
			menu.PositionX = scorePanelSprite.PositionX + scorePanelWidth / 2 - scorePanelWidth * 0.1f;
			menu.PositionY = scorePanelSprite.PositionY - scorePanelHeight / 2;
			
			// Replay stage.
			var itemReplayStage = new CCMenuItemImage(GetImagePath(FilenameReplayStage), null, OnReplayStagePressed);
			var itemReplayStageHalfWidth = itemReplayStage.ContentSize.Width / 2;
			// Replay stays at the menu origin, and the other items are positioned leftward from
			// its half width.
			menu.AddChild(itemReplayStage, MenuItemOrderZ);
			
			CCMenuItem itemPlayNextStage = null;
			if (Cleared) {
				// Play next stage.
				itemPlayNextStage = new CCMenuItemImage(GetImagePath(FilenamePlayNextStage), null, OnPlayNextStagePressed);
				// For example, a replay item 100 wide and a next item 90 wide put the next item at
				// -50 - 60 = -110.
				itemPlayNextStage.PositionX = -itemReplayStageHalfWidth - itemPlayNextStage.ContentSize.Width / 1.5f;
				menu.AddChild(itemPlayNextStage, MenuItemOrderZ);
			}
			
			CCMenuItem itemMenu;
			// Without a next-stage button the large menu button takes that slot; otherwise a
			// smaller menu button goes further left, past the next-stage item.
			if (itemPlayNextStage == null) {
				itemMenu = new CCMenuItemImage(MenuScreen.GetImagePath("option_menu_button_large"), null, OnMenuPressed);
				itemMenu.PositionX = -itemReplayStageHalfWidth - itemMenu.ContentSize.Width / 1.5f;
			} else {
				itemMenu = new CCMenuItemImage(MenuScreen.GetImagePath("option_menu_button"), null, OnMenuPressed);
				itemMenu.PositionX = -itemReplayStageHalfWidth - itemMenu.ContentSize.Width / 1.15f - itemPlayNextStage.ContentSize.Width;
			}
			menu.AddChild(itemMenu, MenuItemOrderZ);
			
			AddChild(menu, MenuOrderZ);
		}
		
		/// <summary>
		/// Medals appear at 0, 0.5 and 1.0 seconds after this call, and the sound counter restarts
		/// so the first medal plays sound 1.
		/// </summary>
		private void AddMedals(float delta) {
			float delay = 0.0f;
			var medals = GetMedals();
			TrophySoundCount = 0;
			foreach (CCSprite medal in medals) {
				
				ScheduleOnce((dt) => {
					AddMedalWithAnimation(medal);
				}, delay);
				delay += MedalEnterDuration;
			}
		}
		
		private void AddMedalWithAnimation(CCSprite medalSprite) {
			AddChild(medalSprite, MedalOrderZ);
			
			// Scale is set before the shrink action is built, so its target is 2.5 / 2.5 = 1 and
			// the sprite shrinks from 2.5 to 1 while fading in.
			medalSprite.Scale = 2.5f;
			
			// A zero-length fade to 0 makes the sprite transparent first, so the 0.5 s fade to
			// full opacity starts from nothing.
			var fadeAction = new CCFadeTo(0.0f, 0);
			var animation = new CCFadeTo(MedalEnterDuration, 255);
			var scaleAnim = new CCScaleTo(MedalEnterDuration, medalSprite.Scale / 2.5f);
			
			medalSprite.RunAction(new CCSequence(fadeAction, animation));
			medalSprite.RunAction(scaleAnim);
			
			// Incremented before the sound call, so the first, second and third medals pass 1, 2
			// and 3.
			TrophySoundCount += 1;
			
			// Explosions.
			ScheduleOnce((dt) => {
				MakeFireWorkExplosion(medalSprite);
			}, 0.4f);
			
			PlayTrophyAppearSound(TrophySoundCount);
		}
		
		/// <summary>
		/// trophyCount is a by-value parameter, so the delayed callback keeps this call's count
		/// even after TrophySoundCount changes.
		/// </summary>
		private void PlayTrophyAppearSound(int trophyCount) {
			
			ScheduleOnce((dt) => {
				GameSounds.SharedGameSounds.PlayTrophyAppearSound(trophyCount);
			}, 0.4f);
			
		}
		
		private void MakeFireWorkExplosion(CCSprite sprite) {
			
			// A new star sprite is created on each call only to supply the particle texture;
			// StarSprite holds the latest one.
			StarSprite = GetSpriteFromImage(GetImagePath(FilenameStar));
			
			CCParticleSystem emitter = new CCParticleExplosion();
			emitter.Texture = StarSprite.Texture;
			emitter.Position = sprite.Position;
			
			// explode mode
			emitter.EmitterMode = CCEmitterMode.Gravity;
			// Fifteen particles live 1 second each, spin from 300 down to 0, and leave at speed
			// 285 under strong downward gravity.
			emitter.Life = 1.0f;
			emitter.TotalParticles = 15;
			emitter.Scale = 1.8f;
			
			// Horizontal gravity is 15 times the value RandomPicker.Pick returns from 1 and -1, so
			// the falling particles drift sideways.
			emitter.Gravity = new CCPoint(RandomPicker.Pick(1, -1) * 15, -600);
			
			emitter.StartColor = new CCColor4F(1, 232 / 255f, 40 / 255f, 1);
			// Same color as the start, but alpha falls to 0.01 so the particles fade out.
			emitter.EndColor = new CCColor4F(1, 232 / 255f, 40 / 255f, 0.01f);
			
			emitter.StartSpin = 300f;
			emitter.EndSpin = 0.0f;
			emitter.Speed = 285f;
			
			emitter.ZOrder = ExplosionOrderZ;
			// The emitter removes itself once its particles finish, so repeated bursts don't leave
			// children behind.
			emitter.AutoRemoveOnFinish = true;
			
			AddChild(emitter);
		}
		
		#region Score
		
		private void OnCleared() {
			// The score is saved before stage data is incremented; both run only from the
			// constructor, and only for a cleared stage.
			SaveScore();
			
			Data.TryIncrementStageData();
		}
		
		private void SaveScore() {
			var medalsCount = MedalsCount;
			
			var scoreKeeper = ScoreKeeper.Instance;
			var playingLevel = Data.PlayingLevel;
			var playingStage = Data.PlayingStage;
			var score = scoreKeeper.GetScoreFor(playingLevel, playingStage);
			// Stored results only go up: with 2 stored and 1 earned now, nothing is written.
			if (score < medalsCount) {
				scoreKeeper.SetScoreFor(playingLevel, playingStage, medalsCount);
			}
		}
		
		#endregion
		
		#region Medals
		
		/// <summary>
		/// The order small, medium, large is required, because the medium medal is positioned from
		/// the small one and the large from the medium.
		/// </summary>
		private List<CCSprite> GetMedals() {
			List<CCSprite> medals = new List<CCSprite>();
			
			// Small medal.
			if (Cleared) {
				medals.Add(CreateSmallMedal());
			}
			
			// Medium medal (Silver).
			if (HasMediumMedal) {
				medals.Add(CreateMediumMedal());
			}
			
			// Large medal (Gold).
			if (HasLargeMedal) {
				medals.Add(CreateLargeMedal());
			}
			
			return medals;
		}
		
		private CCSprite CreateSmallMedal() {
			smallMedalSprite = GetSpriteFromImage(GetImagePath(FilenameMedal));
			// Left of the panel center by 25.75% of the panel width and below it by 20.25% of its
			// height.
			smallMedalSprite.PositionX = scorePanelSprite.PositionX - scorePanelSprite.ContentSize.Width * 0.2575f;
			smallMedalSprite.PositionY = scorePanelSprite.PositionY - scorePanelSprite.ContentSize.Height * 0.2025f;
			
			return smallMedalSprite;
		}
		
		private CCSprite CreateMediumMedal() {
			mediumMedalSprite = GetSpriteFromImage(GetImagePath(FilenameMedal));
			// Steps right by both half widths plus MedalSpace, and moves up by the height ratio.
			mediumMedalSprite.PositionX = smallMedalSprite.PositionX + smallMedalSprite.ContentSize.Width / 2 + mediumMedalSprite.ContentSize.Width / 2 + MedalSpace;
			mediumMedalSprite.PositionY = smallMedalSprite.PositionY * MedalHeightIncrementRatio;
			
			return mediumMedalSprite;
		}
		
		private CCSprite CreateLargeMedal() {
			largeMedalSprite = GetSpriteFromImage(GetImagePath(FilenameMedal));
			largeMedalSprite.PositionX = mediumMedalSprite.PositionX + mediumMedalSprite.ContentSize.Width / 2 + mediumMedalSprite.ContentSize.Width / 2 + MedalSpace;
			largeMedalSprite.PositionY = mediumMedalSprite.PositionY * MedalHeightIncrementRatio;
			
			return largeMedalSprite;
		}
		
		#endregion
		
		#region Menu event handling
		
		private void OnReplayStagePressed(object sender) {
			LaunchStageScene(Data.PlayingLevel, Data.PlayingStage);
		}
		
		private void OnPlayNextStagePressed(object sender) {
			// When TryIncrementPlayingStage returns false, level unlocking is checked and the game
			// menu replaces this scene instead of starting a stage.
			var stageExists = Data.TryIncrementPlayingStage();
			if (stageExists) {
				LaunchStageScene(Data.PlayingLevel, Data.PlayingStage);
			} else {
				TryUnlockLevels();
				
				LaunchGameMenu();
			}
		}
		
		private void OnMenuPressed(object sender) {
			TryUnlockLevels();
			
			// Pushes rather than replaces, so this scoreboard's scene stays on the director's
			// stack beneath the menu.
			CCScene scene = GameMenuController.GetScene(false, true, Data.PlayingLevel);
			CCDirector.SharedDirector.PushScene(scene);
		}
		
		private void LaunchGameMenu() {
			// Replaces the running scene, unlike OnMenuPressed, which pushes.
			CCScene scene = GameMenuController.GetScene(false, false);
			CCDirector.SharedDirector.ReplaceScene(scene);
		}
		
		private void TryUnlockLevels() {
			// Level 1.
			if (!Data.FirstLevelCleared && Data.PlayingLevel == LevelCollection.Level1 && Data.PlayingStageIsLast) {
				Data.OnFirstLevelCleared();
			}
		}
		
		private void LaunchStageScene(int level, int stage) {
			// This layer is removed and cleaned up before GameLoader starts the stage.
			RemoveFromParentAndCleanup(true);
			GameLoader.Instance.TryLoadWithAd(level, stage);
		}
		
		#endregion
		
		/// <summary>
		/// Image paths resolve the same way as for ScreenOverlays.
		/// </summary>
		private static string GetImagePath(string image) {
			return ScreenOverlays.GetImagePath(image);
		}
		
		#region Layer RAM Management
		
		public override RAMPriority GetLayerRAMPriority() {
			return RAMPriority.Medium;
		}
		
		/// <summary>
		/// <returns>True if the layer will change its ram priority automatically,
		/// depending on if it has been reloaded or not. The preference here will
		/// be overridden by the LayerPreferences on the CacheManager.</returns>
		/// </summary>
		public override bool GetCanChangeRAMPriority() {
			return false;
		}
		#endregion
	}
}
