// The stage flow: loading a stage, its HUD, swipes and taps, crystals, the fragment, the time-out,
// the scoreboard, the tutorials, unlocking and pause. Most tests run the game in this process,
// reach the stage through GameLoader (what the stage menu calls) and drive frames and touches.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Android.App;
using Cocos2D;
using CocosDenshion;
using Xunit;

namespace Alien.Tests
{
	/// <summary>
	/// All tests share the process-wide GameData, ScoreKeeper, director and activity stack. Each
	/// test therefore sets what it later reads, such as tutorial flags and scores, before it acts.
	/// </summary>
	public class StageTests
	{
		static GameData Data { get { return GameData.SharedData; } }

		/// <summary>
		/// Read through GameLayer.Instance on every access, so after a reload these properties
		/// point at the new stage.
		/// </summary>
		static StageStats Stats { get { return GameLayer.Instance.Stage.Stats; } }

		static GameContents Content { get { return GameLayer.Instance.Stage.Content; } }

		static Character Alien { get { return Content.Character; } }

		/// <summary>
		/// Looks only at the direct children of the running scene, not at nested nodes.
		/// </summary>
		static bool Shows<T>() { return CCDirector.SharedDirector.RunningScene.Children.Any(n => n is T); }

		/// <summary>
		/// Splitting the scene dump on the medal texture prefix gives one more part than there are
		/// medals. For example, three medals give four parts, and four minus one is three.
		/// </summary>
		static int Medals() { return AndroidHost.Describe().Split("texture ScreenOverlays/scoreboard_medal").Length - 1; }

		/// <summary>Loads a stage as the stage menu does, with the game on top and in the foreground.</summary>
		static void Load(int level, int stage, bool tapSeen = true, bool swipeSeen = true)
		{
			// The Program activity is launched only when it is not already on top, and then it
			// gets 7 seconds to reach its start.
			if (!(ActivityStack.Top is Program))
			{
				ActivityStack.Launch(typeof(Program));
				AndroidHost.Wait(7);
			}
			AndroidHost.Resume();
			// Design resolution is set for each load, so the touch coordinates the tests use map
			// the same way every time.
			ResolutionManager.SetDesignResolution(false);
			Data.TutorialTapShown = tapSeen;
			Data.TutorialSwipeShown = swipeSeen;
			// Reset before every load, so each test calls TryLoadWithAd with the same count.
			Data.NumberGameLoaded = 0;
			GameLoader.Instance.TryLoadWithAd(level, stage);
			AndroidHost.Wait(0.5f);
		}

		/// <summary>
		/// A tap is a touch that starts and ends at the same point, by default the screen centre.
		/// </summary>
		static void Tap(float x = 512, float y = 288) { AndroidHost.Touch(x, y, x, y); }

		/// <summary>
		/// A 400-point horizontal drag at y 300: from 300 to 700 when going right, and reversed
		/// when going left.
		/// </summary>
		static void Swipe(bool right) { AndroidHost.Touch(right ? 300 : 700, 300, right ? 700 : 300, 300); }

		static void Play(int level, int stage)
		{
			Load(level, stage);
			// The tap dismisses the start overlay, which also starts the clock.
			Tap();
		}

		/// <summary>Runs frames until the condition holds, at most the given game seconds.</summary>
		static void Until(Func<bool> done, float seconds)
		{
			// Counts 48 frames per game second, so 3 seconds allow up to 144 frames. The loop
			// stops early once the condition holds, and the assert afterwards fails with a message
			// if it never does.
			for (int i = 0; i < seconds * 48 && !done(); i++)
				AndroidHost.Frames(1);
			Assert.True(done(), "not reached in " + seconds + " s");
		}

		static void PutAlienAt(float x, float y = 3)
		{
			// Moves the body straight to the point with angle 0 and no physics step in between.
			Alien.GetBody().SetTransform(new Box2D.Common.b2Vec2(x, y), 0);
		}

		static float FragmentX { get { return Content.GetGameObjectByName("fragment").GetBody().Position.x; } }

		static void Clear()
		{
			// Placing the character on the fragment and running 30 frames lets the contact take
			// the fragment and finish the stage.
			PutAlienAt(FragmentX);
			AndroidHost.Frames(30);
		}

		static int[] Hud()
		{
			// Single throws unless the running scene has exactly one HUD layer.
			var hud = CCDirector.SharedDirector.RunningScene.Children.OfType<StageStatsLayer>().Single();
			// In child order, as the HUD test reads them: index 0 holds the crystal total, 2 the
			// crystals collected, 3 the seconds left and 4 the tenth of a second.
			return hud.Children.OfType<NumberSprite>().Select(n => n.Number).ToArray();
		}

		[Theory]
		[InlineData(1, "ForestStage", "birds")]
		[InlineData(2, "IceStage", "wind")]
		[InlineData(3, "VolcanoStage", "volcanobg")]
		[InlineData(4, "DesertStage", "desert")]
		[InlineData(5, "MachineStage", "machinebg")]
		public void AStageOfEachWorldLoadsWithItsObjectsBackgroundAndStartOverlayAndATapStartsTheClock(int level, string stageClass, string music)
		{
			Load(level, 1);
			string scene = AndroidHost.Describe();
			// Level 1 to 5 picks the folder at index level minus 1. For example, level 3 gives
			// Volcano.
			string folder = new[] { "Forest", "Ice", "Volcano", "Desert", "Machine" }[level - 1];
			Assert.Contains("  " + stageClass, scene);
			Assert.Contains("texture " + folder + "/sky", scene);
			Assert.Contains("texture " + folder + "/hills", scene);
			Assert.Contains("Crystal \"crystal1\"", scene);
			Assert.Contains("Fragment \"fragment\"", scene);
			Assert.Contains("Character1", scene);
			Assert.Contains("music: Sounds/" + music + ".mp3 (playing)", scene);
			Assert.True(Shows<StartButtonLayer>());
			AndroidHost.Wait(2);
			// Two seconds before any tap leave the clock untouched.
			Assert.Equal(Stats.TimeLevelSeconds, Stats.TimeLeftSeconds);
			Tap();
			AndroidHost.Wait(2);
			Assert.False(Shows<StartButtonLayer>());
			Assert.True(Stats.TimeLeftSeconds < Stats.TimeLevelSeconds);
		}

		[Fact]
		public void TheFirstStartEverShowsTheTapTutorialAndTheClockWaitsForIt()
		{
			// With the tap tutorial unseen, the first tap removes the start overlay and brings up
			// the tutorial instead of starting the clock.
			Load(1, 2, tapSeen: false);
			Tap();
			AndroidHost.Wait(2);
			Assert.True(Shows<TutorialTapLayer>());
			Assert.Equal(Stats.TimeLevelSeconds, Stats.TimeLeftSeconds);
			Tap();
			AndroidHost.Wait(2);
			Assert.False(Shows<TutorialTapLayer>());
			Assert.True(Stats.TimeLeftSeconds < Stats.TimeLevelSeconds);
			Assert.True(Data.TutorialTapShown);
		}

		[Fact]
		public void TheHudShowsTheCrystalsCollectedAndTheTimeLeftCountingDown()
		{
			Play(2, 1);
			int[] start = Hud();
			// At the start, the HUD shows the full crystal total, zero crystals collected and 60
			// seconds.
			Assert.Equal(new[] { Stats.CrystalsTotal, 0, 60 }, new[] { start[0], start[2], start[3] });
			AndroidHost.Wait(2);
			int[] hud = Hud();
			Assert.Equal(new[] { Stats.TimeLeftSeconds, Stats.SubSecond }, hud.Skip(3));
			// After two seconds the HUD shows between 57 and 59 whole seconds.
			Assert.InRange(hud[3], 57, 59);
			AndroidHost.Wait(2);
			Assert.True(Hud()[3] < hud[3]);
		}

		[Fact]
		public void ASwipeLaunchesTheCharacterOnlyWhenItStandsAndATapFiresTheHitterItTouches()
		{
			Play(2, 1);
			// Effects already played are counted first, so Skip checks only the sounds that
			// follow.
			int landing = CCSimpleAudioEngine.SharedEngine.PlayedEffects.Count;
			Swipe(true);
			Assert.True(Alien.InitSpecialMove);
			AndroidHost.Wait(0.6f);
			Assert.True(Alien.GetBody().LinearVelocity.x > 3);
			AndroidHost.Wait(2);
			Assert.Contains(CCSimpleAudioEngine.SharedEngine.PlayedEffects.Skip(landing), e => e.Contains("alien_hit"));

			Play(2, 1);
			// Put at height 8 the character is in the air, so the swipe is refused.
			PutAlienAt(4, 8);
			Swipe(false);
			Assert.False(Alien.InitSpecialMove);
			AndroidHost.Wait(3);
			// Three seconds later the character has landed in alien form, and the next swipe is
			// accepted.
			Assert.True(Alien.InAlienForm);
			Swipe(false);
			Assert.True(Alien.InitSpecialMove);
			AndroidHost.Wait(0.55f);
			Assert.True(Alien.GetBody().LinearVelocity.x < -3);

			Play(1, 3);
			var hitter = (Hitter)Content.GetGameObjectByName("hitter");
			int effects = CCSimpleAudioEngine.SharedEngine.PlayedEffects.Count;
			Tap();
			// The tap fires the hitter and plays its sound, and within a second the character is
			// past x 5.
			Assert.True(hitter.IsMoving);
			Assert.Contains(CCSimpleAudioEngine.SharedEngine.PlayedEffects.Skip(effects), e => e.EndsWith("hittersound.wav"));
			AndroidHost.Wait(1);
			Assert.True(Alien.GetBody().Position.x > 5);
		}

		[Fact]
		public void ACharacterLaunchedFromTheStickyFloorCannotBeLaunchedAgainInMidAir()
		{
			Play(1, 5);
			PutAlienAt(14);
			Until(() => Alien.IsStuck, 3);
			Swipe(true);
			// Waits until the launch flag has cleared and the character is above y 4, that is in
			// mid-air after leaving the sticky floor.
			Until(() => !Alien.InitSpecialMove && Alien.GetBody().Position.y > 4, 3);
			Swipe(true);
			Assert.False(Alien.InitSpecialMove);
		}

		[Fact]
		public void TouchingACrystalTakesItWithTheStarEffectAndSoundAndTheHudCountsIt()
		{
			Play(1, 1);
			int effects = CCSimpleAudioEngine.SharedEngine.PlayedEffects.Count;
			Swipe(true);
			Until(() => Stats.CrystalsCollected > 0, 3);
			// Three more frames let the star effect and particles appear in the scene dump.
			AndroidHost.Frames(3);
			string scene = AndroidHost.Describe();
			Assert.DoesNotContain("\"crystal1\"", scene);
			Assert.Contains("\"crystal2\"", scene);
			Assert.Contains("CCParticleExplosion", scene);
			Assert.Contains("texture GameCollectable/star_effect", scene);
			Assert.Contains(CCSimpleAudioEngine.SharedEngine.PlayedEffects.Skip(effects), e => e.EndsWith("collect_crystal.wav"));
			Assert.Equal(1, Stats.CrystalsCollected);
			Assert.Equal(1, Hud()[2]);
		}

		[Fact]
		public void TouchingTheFragmentClearsTheStageStopsTheClockAndSavesTheMedals()
		{
			Play(1, 1);
			// Resetting the stored score to 0 makes the saved medals come from this clear alone.
			ScoreKeeper.Instance.SetScoreFor(1, 1, 0);
			Swipe(true);
			Until(Shows<ScoreboardLayer>, 8);
			int left = Stats.TimeLeftSeconds;
			AndroidHost.Wait(3);
			// Three seconds after the scoreboard appears, the clock still reads the same time.
			Assert.Equal(left, Stats.TimeLeftSeconds);
			Assert.True(Stats.FragmentCollected);
			Assert.Equal(3, Stats.CrystalsCollected);
			Assert.Contains("texture ScreenOverlays/scoreboard_mission_cleared", AndroidHost.Describe());
			Assert.Equal(3, Medals());
			Assert.Equal(3, ScoreKeeper.Instance.GetScoreFor(1, 1));
			Assert.False(Data.StageIsLocked(1, 2));
		}

		[Fact]
		public void RunningOutOfTimeFailsTheStageOnceWithNoMedals()
		{
			Play(1, 1);
			ScoreKeeper.Instance.SetScoreFor(1, 1, 0);
			// Allows up to 80 game seconds for the clock to run out with no input.
			Until(Shows<ScoreboardLayer>, 80);
			AndroidHost.Wait(3);
			// Still exactly one scoreboard three seconds later, so the time-out does not fire
			// twice.
			Assert.Single(CCDirector.SharedDirector.RunningScene.Children.OfType<ScoreboardLayer>());
			Assert.False(Stats.HasTimeLeft);
			Assert.Contains("texture ScreenOverlays/scoreboard_mission_failed", AndroidHost.Describe());
			Assert.Equal(0, Medals());
			Assert.Equal(0, ScoreKeeper.Instance.GetScoreFor(1, 1));
		}

		[Fact]
		public void TheScoreboardReplaysGoesToTheNextStageOrBackToTheMenu()
		{
			Play(1, 1);
			Clear();
			GameLayer first = GameLayer.Instance;
			// Scoreboard buttons sit at y 64. The one at x 537 replays the stage in a new
			// GameLayer, 463 goes to the next stage and 386 goes back to the menu.
			Tap(537, 64);
			AndroidHost.Wait(0.5f);
			Assert.NotSame(first, GameLayer.Instance);
			Assert.Equal(1, Data.PlayingStage);
			Assert.True(Shows<StartButtonLayer>());

			Tap();
			Clear();
			Tap(463, 64);
			AndroidHost.Wait(0.5f);
			Assert.Equal(2, Data.PlayingStage);
			Assert.True(Shows<StartButtonLayer>());

			Tap();
			Clear();
			Tap(386, 64);
			AndroidHost.Wait(0.5f);
			Assert.True(Shows<GameMenuStagesLayer>());

			Play(2, 10);
			Clear();
			// After stage 10, the next button goes to the map, and PlayingStage stays at 10.
			Tap(463, 64);
			AndroidHost.Wait(0.5f);
			Assert.True(Shows<GameMenuLevelLayer>());
			Assert.Equal(10, Data.PlayingStage);
		}

		[Fact]
		public void TheFirstSwipeTriggerShowsTheSwipeTutorialOnce()
		{
			Load(1, 1, swipeSeen: false);
			Tap();
			AndroidHost.Wait(3.5f);
			Assert.True(Shows<TutorialSwipeLayer>());
			// The swipe both closes the tutorial and launches the character.
			Swipe(true);
			Assert.False(Shows<TutorialSwipeLayer>());
			Assert.True(Alien.InitSpecialMove);
			Assert.True(Data.TutorialSwipeShown);
		}

		[Fact]
		public void ClearingTheLastForestStageUnlocksTheOtherWorldsOnTheMap()
		{
			using (var device = new Device())
			{
				// A fresh device with the intro done, both tutorials seen and forest stage 10 as
				// the latest stage.
				File.WriteAllLines(Path.Combine(device.Folder, "UserDefault.txt"), new[] { "FirstRunKey=False", "TutorialTapShownKey=True", "TutorialSwipeShownKey=True", "LatestStageOfLevel1Key=10" });
				var commands = new List<string> { "wait 7", "tap 992 432", "wait 3", "tap 670 150", "wait 3", "tap 512 288", "wait 1" };
				// Twelve rightward swipes two seconds apart, then the scoreboard's next button.
				for (int i = 0; i < 12; i++)
					commands.AddRange(new[] { "swipe 300 300 700 300", "wait 2" });
				commands.AddRange(new[] { "tap 463 64", "wait 2", "show" });
				string map = device.Run(commands.ToArray());
				// Only the last scene dump is kept, so earlier snapshots cannot satisfy the
				// checks.
				map = map.Substring(map.LastIndexOf("CCScene"));
				// The trailing newline matches the plain ice texture and not its _disabled
				// variant.
				Assert.Contains("texture Menu/menu_level_ice\n", map);
				Assert.DoesNotContain("_disabled", map);
				Assert.Contains("LatestStageOfLevel5Key=1", File.ReadAllText(Path.Combine(device.Folder, "UserDefault.txt")));
			}
		}

		[Fact]
		public void PauseFreezesTheClockThePhysicsAndTheActionsAndResumeGoesOn()
		{
			Play(1, 1);
			Swipe(true);
			AndroidHost.Wait(0.3f);
			// The same button pauses the game and, tapped again, resumes it.
			Tap(992, 544);
			string paused = AndroidHost.Describe();
			float x = Alien.GetBody().Position.x;
			AndroidHost.Wait(3);
			// An identical scene dump after three seconds means that no node, action or texture
			// changed while paused.
			Assert.Equal(paused, AndroidHost.Describe());
			Assert.Equal(x, Alien.GetBody().Position.x);
			// Seconds and tenths combined into one number. For example, 58 s and 3 tenths give
			// 583.
			int left = Stats.TimeLeftSeconds * 10 + Stats.SubSecond;
			Tap(992, 544);
			AndroidHost.Wait(1);
			Assert.True(Stats.TimeLeftSeconds * 10 + Stats.SubSecond < left);
			Assert.True(Alien.GetBody().Position.x > x + 1);
		}

		[Theory]
		[InlineData(36, 2)]
		[InlineData(54, 1)]
		public void TheScoreGivesTheSilverAndGoldMedalsOnlyAtTheirThresholdsAndALowerCountKeepsTheBest(float wait, int medals)
		{
			Play(1, 1);
			// A stored best of 2 tests that a lower result does not replace it.
			ScoreKeeper.Instance.SetScoreFor(1, 1, 2);
			AndroidHost.Wait(wait);
			Swipe(true);
			Until(Shows<ScoreboardLayer>, 8);
			AndroidHost.Wait(2);
			int score = Stats.CrystalsCollected * Stats.PointsPerCrystal + Stats.TimeLeftSeconds * Stats.PointsPerSecond;
			// Recomputes the count as one medal plus one each for the silver and gold thresholds,
			// and checks it against the value each case expects.
			Assert.Equal(medals, 1 + (score >= Stats.PointsForSilver ? 1 : 0) + (score >= Stats.PointsForGold ? 1 : 0));
			Assert.Equal(medals, Medals());
			// For the one-medal case, Math.Max keeps the stored 2.
			Assert.Equal(Math.Max(2, medals), ScoreKeeper.Instance.GetScoreFor(1, 1));
		}

		[Fact]
		public void ClearingTheLatestStageUnlocksOnlyTheNextAndAReplayUnlocksNothing()
		{
			// Takes the highest forest stage that is currently open, whatever earlier tests have
			// left behind.
			int latest = Enumerable.Range(1, 10).Last(s => !Data.StageIsLocked(1, s));
			Play(1, latest);
			Clear();
			Assert.False(Data.StageIsLocked(1, latest + 1));
			Assert.True(Data.StageIsLocked(1, latest + 2));
			Play(1, 1);
			Clear();
			// Replaying stage 1 leaves the stage two past the latest still locked.
			Assert.True(Data.StageIsLocked(1, latest + 2));
		}

		[Fact]
		public void TheClockCountsDownInTenthsAndEndsAtZero()
		{
			var shown = new List<string>();
			int ended = 0;
			// The two callbacks count how often the end is reached and record each display as
			// seconds.tenths.
			var clock = new GameTimeCounter(1, 1, () => ended++, (s, t) => shown.Add(s + "." + t));
			clock.Update(0.05f);
			clock.Update(0.05f);
			clock.Update(0.5f);
			for (int i = 0; i < 9; i++)
				clock.Update(0.1f);
			// The steps of 0.05, 0.05, 0.5 and then nine of 0.1 show 1.0, 0.9 and 0.8 first and
			// end at 0.0 without calling the end.
			Assert.Equal(new[] { "1.0", "0.9", "0.8" }, shown.Take(3));
			Assert.Equal("0.0", shown.Last());
			Assert.Equal(0, ended);
			clock.Update(0.1f);
			// One more tenth calls the end callback exactly once.
			Assert.Equal(1, ended);
		}

		[Fact]
		public void OnlyTheCharactersBodyTakesTheFragmentNotItsWiderSensor()
		{
			Play(1, 1);
			// At 1.8 units short of the fragment, the character does not take it; at 1.4 units
			// short, it does.
			PutAlienAt(FragmentX - 1.8f);
			AndroidHost.Frames(30);
			Assert.False(Stats.FragmentCollected);
			PutAlienAt(FragmentX - 1.4f);
			AndroidHost.Frames(30);
			Assert.True(Stats.FragmentCollected);
		}
	}
}
