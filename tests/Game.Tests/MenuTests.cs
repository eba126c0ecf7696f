/*
 * Drives a Device with text commands (waits, taps, swipes and shows) and cuts its captured output
 * into one snapshot per show with Shows. Assertions then look for scene node names, textures and
 * the music line in chosen snapshots. LaterRun gives a device that has already run once, so its
 * next launch starts as a later run. WatchingTheIntro and IntroScenes together sample the whole
 * intro and check its scene order. The last tests call the shared GameSounds, audio engine and
 * GameData directly, and put back any setting they change in a finally block.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using CocosDenshion;
using Xunit;

namespace Alien.Tests
{
	/// <summary>The intro, menu, options and kept-settings jobs from the start command, then the rules they rest on.</summary>
	public class MenuTests
	{
		// Screen points of the buttons, from the positions that `show` gives in design points.
		const string Start = "tap 992 432", Skip = "tap 960 448";
		/// <summary>
		/// The three main menu buttons share x 992 and sit 61 points apart in y, in the order
		/// Stages, Intro, Options.
		/// </summary>
		const string StagesButton = "tap 992 419", IntroButton = "tap 992 480", OptionsButton = "tap 992 541";
		/// <summary>
		/// Both option items share x 512, so they differ only in height.
		/// </summary>
		const string SoundItem = "tap 512 121", VoiceItem = "tap 512 199";
		/// <summary>
		/// The three stage buttons lie on one row at y 72, while the two world buttons are placed
		/// on the map itself.
		/// </summary>
		const string Forest = "tap 315 263", Ice = "tap 371 122", StageOne = "tap 354 72", StageThree = "tap 512 72", StageFour = "tap 591 72";
		/// <summary>
		/// Each is the music line exactly as a show prints it, and it is compared only by
		/// substring.
		/// </summary>
		const string IntroMusic = "music: Sounds/music_intro.mp3 (playing)", TitleMusic = "music: Sounds/music_title_menu.mp3 (playing)";

		static List<string> Shows(string output)
		{
			// With m and s set, each match starts at a line beginning with a CC node name followed
			// by " at " and runs lazily to the first line starting with "music: ". Every show
			// therefore becomes one element that ends with its music line, and any output between
			// shows is dropped. The lazy quantifier keeps two shows in a row from merging into
			// one.
			return Regex.Matches(output, @"(?ms)^CC\w+ at .*?^music: [^\n]*").Select(m => m.Value).ToList();
		}

		static int Count(string show, string pattern)
		{
			// Counts non-overlapping matches, so a pattern that could match twice in one spot is
			// counted only once.
			return Regex.Matches(show, pattern).Count;
		}

		/// <summary>Runs the game once, so that the next launch is a later run.</summary>
		static Device LaterRun()
		{
			var device = new Device();
			device.Run("wait 1");
			// The device is returned still running and undisposed, so each caller wraps it in
			// using.
			return device;
		}

		/// <summary>The commands, then a show every two seconds for the length of the intro and a little more.</summary>
		static string[] WatchingTheIntro(params string[] commands)
		{
			// Twenty-five wait/show pairs add 50 game seconds with 25 snapshots after the
			// commands. SelectMany flattens the pairs into the sequence wait 2, show, wait 2, show
			// and so on.
			return commands.Concat(Enumerable.Repeat(new[] { "wait 2", "show" }, 25).SelectMany(c => c)).ToArray();
		}

		/// <summary>The intro scenes in the order they were shown; each shown with the intro music.</summary>
		static List<string> IntroScenes(List<string> shows)
		{
			var scenes = new List<string>();
			foreach (string show in shows)
			{
				// Only a line with two spaces of indent, IntroAni, one digit and a space counts,
				// so only single-digit scene numbers are read.
				Match intro = Regex.Match(show, @"^  (IntroAni\d) ", RegexOptions.Multiline);
				if (intro.Success)
				{
					// Every snapshot that holds an intro scene must also carry the intro track, so
					// a scene shown with other music fails the test here.
					Assert.Contains(IntroMusic, show);
					// Only a scene's first appearance is kept. For example, snapshots showing
					// IntroAni1, IntroAni1 and then IntroAni2 give the list IntroAni1, IntroAni2.
					if (!scenes.Contains(intro.Groups[1].Value))
						scenes.Add(intro.Groups[1].Value);
				}
			}
			return scenes;
		}

		/// <summary>
		/// Recognises stage 1-1 from the scene dump plus the loader's log line. That log line is
		/// searched in the whole output, because it never appears inside a show.
		/// </summary>
		static void AssertStageOneOne(string output, string show)
		{
			Assert.Contains("GameLayer", show);
			Assert.Contains("ForestStage", show);
			Assert.Contains("LevelLoader: Loading \"swipetrigger\"", output);
		}

		[Fact]
		public void FirstStartPlaysTheSevenIntroScenesWithTheirMusicThenLoadsStageOneOne()
		{
			using (var device = new Device())
			{
				// Start is tapped 7 seconds in, and then the 50 seconds of sampling begin.
				string output = device.Run(WatchingTheIntro("wait 7", Start));
				List<string> shows = Shows(output);
				// Passes only for exactly seven scenes in the order 1 to 7, with none missing,
				// repeated out of order or extra.
				Assert.Equal(Enumerable.Range(1, 7).Select(i => "IntroAni" + i), IntroScenes(shows));
				// By the last snapshot, about 50 seconds after Start, the stage must be up.
				AssertStageOneOne(output, shows.Last());
				// A zooming scene moves toward its end scale of 1 and never past it.
				var zooms = shows.Select(show => Regex.Match(show, @"^  (IntroAni\d) .* scale ([\d.]+)", RegexOptions.Multiline)).Where(m => m.Success);
				// Scales are grouped per scene and parsed with the invariant culture, so "0.5"
				// reads the same under any locale. A scene passes when all its scales are at most
				// 1 or all are at least 1. For example, 0.8, 0.95, 1 passes and 0.9, 1.1 fails.
				foreach (var scales in zooms.GroupBy(m => m.Groups[1].Value, m => float.Parse(m.Groups[2].Value, System.Globalization.CultureInfo.InvariantCulture)))
					Assert.True(scales.All(x => x <= 1) || scales.All(x => x >= 1), scales.Key + " zoomed past 1: " + string.Join(", ", scales));
			}
		}

		[Fact]
		public void SkipGoesToStageOneOneOnTheFirstRunAndToTheMenuFromTheIntroOfTheMenu()
		{
			using (var device = new Device())
			{
				// Skip is tapped 5 seconds after Start, while the first snapshot still shows intro
				// scene 1.
				string output = device.Run("wait 7", Start, "wait 5", "show", Skip, "wait 6", "show");
				List<string> shows = Shows(output);
				Assert.Contains("IntroAni1", shows[0]);
				AssertStageOneOne(output, shows[1]);
			}
			// A new Device starts fresh, so this launch is again a first run.
			using (var device = new Device())
			{
				// The first run's intro watched to its end, then the menu's intro (reached through the pause menu) skipped.
				List<string> shows = Shows(device.Run("wait 7", Start, "wait 50", "tap 512 288", "wait 1", "tap 992 544", "wait 1", "tap 896 544",
					"wait 1", IntroButton, "wait 4", "show", Skip, "wait 6", "show"));
				Assert.Contains("IntroAni1", shows[0]);
				// Skipping the menu's intro lands back on the selection menu and loads no stage.
				Assert.Contains("GameMenuSelectionLayer", shows[1]);
				Assert.DoesNotContain("GameLayer", shows[1]);
			}
		}

		[Fact]
		public void LaterStartShowsTheLoadingScreenThenTheWorldMap()
		{
			using (Device device = LaterRun())
			{
				// The first snapshot comes 0.5 s into the launch, the second 0.5 s after Start and
				// the third 3 s after that.
				List<string> shows = Shows(device.Run("wait 0.5", "show", "wait 7", Start, "wait 0.5", "show", "wait 3", "show"));
				Assert.Contains("IntroLogo", shows[0]);
				Assert.Contains("GameLoadingLayer", shows[1]);
				Assert.Contains("texture loading_word", shows[1]);
				Assert.Contains("GameMenuLevelLayer", shows[2]);
				Assert.Contains("texture Menu/menu_bg", shows[2]);
				// No snapshot of a later run holds any intro scene.
				Assert.DoesNotContain("IntroAni", string.Join("", shows));
			}
		}

		[Fact]
		public void MapDisablesLockedWorldsZoomsIntoAnOpenOneAndStagesGoesBack()
		{
			using (Device device = LaterRun())
			{
				// The four snapshots show the map, the map after the locked Ice world is tapped,
				// the map after Forest is tapped, and the map after Stages is tapped.
				List<string> shows = Shows(device.Run("wait 7", Start, "wait 3.5", StagesButton, "wait 0.5", "show",
					Ice, "wait 0.5", "show", Forest, "wait 0.5", "show", StagesButton, "wait 0.5", "show"));
				foreach (string world in new[] { "ice", "lava", "machine", "desert" })
					Assert.Contains("texture Menu/menu_level_" + world + "_disabled", shows[0]);
				// Four disabled image items, one for each locked world named just above.
				Assert.Equal(4, Count(shows[0], @"CCMenuItemImage #\d at [^\n]* disabled"));
				// Tapping a disabled world opens no stage items.
				Assert.DoesNotContain("ComplexMenuItem", shows[1]);
				// The open world zooms the level layer to scale 3.
				Assert.Contains("GameMenuLevelLayer at (0, 0) size 1024x576 scale 3", shows[2]);
				Assert.Equal(10, Count(shows[2], "ComplexMenuItem"));
				// Nine of the ten stage items are disabled, so only one stage is open.
				Assert.Equal(9, Count(shows[2], @"ComplexMenuItem at [^\n]* disabled"));
				Assert.DoesNotContain("ComplexMenuItem", shows[3]);
				// The Stages button undoes the zoom and removes the stage items.
				Assert.DoesNotContain("scale 3", shows[3]);
				// The trailing newline makes sure the forest texture is the plain one and not the
				// _disabled variant.
				Assert.Contains("texture Menu/menu_level_forest\n", shows[3]);
			}
		}

		[Fact]
		public void ChoosingAnOpenStageLoadsIt()
		{
			using (Device device = LaterRun())
			{
				// StageOne is tapped straight after the map appears, with no Forest tap first.
				string output = device.Run("wait 7", Start, "wait 3.5", StageOne, "wait 5", "show");
				AssertStageOneOne(output, Shows(output)[0]);
			}
		}

		[Fact]
		public void OptionsStopAndStartTheMusicAndTurnVoiceOffAndTheStageKeepsTheMusicOff()
		{
			using (Device device = LaterRun())
			{
				// The snapshots come from Options opened, then each of three Sound taps (the third
				// taken with Voice), and finally the stage 5 s after StageOne.
				List<string> shows = Shows(device.Run("wait 7", Start, "wait 3.5", OptionsButton, "wait 0.5", "show",
					SoundItem, "show", SoundItem, "show", SoundItem, VoiceItem, "show",
					StagesButton, "wait 0.5", Forest, "wait 0.5", StageOne, "wait 5", "show"));
				Assert.Contains("texture Menu/menu_sound_on", shows[0]);
				Assert.Contains("texture Menu/menu_voice_on", shows[0]);
				Assert.Contains(TitleMusic, shows[0]);
				Assert.Contains("texture Menu/menu_sound_off", shows[1]);
				Assert.Contains("music: none", shows[1]);
				Assert.Contains("texture Menu/menu_sound_on", shows[2]);
				Assert.Contains(TitleMusic, shows[2]);
				Assert.Contains("texture Menu/menu_sound_off", shows[3]);
				Assert.Contains("texture Menu/menu_voice_off", shows[3]);
				Assert.Contains("music: none", shows[3]);
				Assert.Contains("ForestStage", shows[4]);
				// Music left off in the options stays off when a stage starts.
				Assert.Contains("music: none", shows[4]);
			}
		}

		[Fact]
		public void IntroFromTheMenuPlaysTheIntroThenReturnsToTheMenu()
		{
			using (Device device = LaterRun())
			{
				// A later run opens the intro from the menu and watches it through the full 50
				// seconds.
				List<string> shows = Shows(device.Run(WatchingTheIntro("wait 7", Start, "wait 3.5", IntroButton)));
				Assert.Equal(Enumerable.Range(1, 7).Select(i => "IntroAni" + i), IntroScenes(shows));
				Assert.Contains("GameMenuSelectionLayer", shows.Last());
				Assert.Contains(TitleMusic, shows.Last());
			}
			using (Device device = LaterRun())
			{
				// The intro chosen again as soon as the menu is back, before its music has switched.
				List<string> shows = Shows(device.Run("wait 7", Start, "wait 3.5", IntroButton, "wait 41.5", IntroButton, "wait 45", "show"));
				// Only the end state is checked: 45 s later the menu and the title music must be
				// back.
				Assert.Contains("GameMenuSelectionLayer", shows.Last());
				Assert.Contains(TitleMusic, shows.Last());
			}
		}

		[Fact]
		public void SoundVoiceProgressMedalsFirstRunAndAdsAreKeptAcrossLaunches()
		{
			// One device serves three launches, so the settings saved by each launch are what the
			// next one reads.
			using (var device = new Device())
			{
				// First launch: skip the intro and clear stage 1-1 with all three medals.
				device.Run("wait 7", Start, "wait 5", Skip, "wait 6", "tap 512 288", "wait 1", "tap 512 288", "wait 1",
					"swipe 300 300 700 300", "wait 3", "swipe 300 300 700 300", "wait 3", "swipe 300 300 700 300", "wait 3");
				// Second launch: turn music and voice off.
				device.Run("wait 7", Start, "wait 3.5", OptionsButton, "wait 0.5", SoundItem, VoiceItem);
				// The five snapshots come before Start, 0.5 s after it, 3 s later, after Stages
				// and after Options.
				List<string> shows = Shows(device.Run("wait 7", "show", Start, "wait 0.5", "show", "wait 3", "show",
					StagesButton, "wait 0.5", "show", OptionsButton, "wait 0.5", "show"));
				Assert.Contains("music: none", shows[0]);
				// Removing the first snapshot shifts the rest down, so the loading screen is now
				// at index 0.
				shows.RemoveAt(0);
				Assert.Contains("GameLoadingLayer", shows[0]);
				// The three medals earned on the first launch.
				Assert.Equal(3, Count(shows[1], "menu_medal_filled"));
				// Eight of the stage items stay disabled after stage 1-1 has been cleared.
				Assert.Equal(8, Count(shows[1], @"ComplexMenuItem at [^\n]* disabled"));
				Assert.Matches(@"ComplexMenuItem at \(-79, 0\) size 64x64\n", shows[1]);
				Assert.Contains("texture Menu/menu_remove_ads_default", shows[2]);
				Assert.Contains("texture Menu/menu_sound_off", shows[3]);
				Assert.Contains("texture Menu/menu_voice_off", shows[3]);
				Assert.Contains("music: none", shows[3]);
			}
		}

		[Fact]
		public void StoredProgressOpensEveryWorldAndEachWorldsStagesUpToTheLatestWithTheirMedals()
		{
			using (var device = new Device())
			{
				// The settings file is written before Run, so the launch reads these keys as its
				// stored state.
				File.WriteAllLines(Path.Combine(device.Folder, "UserDefault.txt"), new[] { "FirstRunKey=False", "LatestStageOfLevel1Key=10",
					"LatestStageOfLevel2Key=3", "LatestStageOfLevel3Key=1", "LatestStageOfLevel4Key=1", "LatestStageOfLevel5Key=1", "score2_1=2" });
				List<string> shows = Shows(device.Run("wait 7", Start, "wait 3.5", "show", Ice, "wait 0.5", "show",
					StageFour, "wait 1", "show", StageThree, "wait 5", "show"));
				Assert.DoesNotContain("ComplexMenuItem", shows[0]);
				Assert.DoesNotContain("disabled", shows[0]);
				// With the latest ice stage stored as 3, seven ice stage items stay disabled.
				Assert.Equal(7, Count(shows[1], @"ComplexMenuItem at [^\n]* disabled"));
				// The two filled medals come from the stored score2_1=2.
				Assert.Equal(2, Count(shows[1], "menu_medal_filled"));
				// Stage four is disabled, so tapping it loads no game.
				Assert.DoesNotContain("GameLayer", shows[2]);
				Assert.Contains("IceStage", shows[3]);
				// Stage three opens and loads the ice stage with its icicle.
				Assert.Contains("Icicle \"icicle1\"", shows[3]);
			}
		}

		[Theory]
		[InlineData(BackGroundMusicCommand.ChangeToBirdsBG, "Sounds/birds.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToWindBG, "Sounds/wind.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToVolcanoBG, "Sounds/volcanobg.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToDesertBG, "Sounds/desert.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToMachineBG, "Sounds/machinebg.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToTitle, "Sounds/music_title_menu.mp3", true)]
		[InlineData(BackGroundMusicCommand.ChangeToIntro, "Sounds/music_intro.mp3", false)]
		public void AMusicCommandPlaysItsTrackKeepCurrentRestoresTheVolumeAndSilenceStopsIt(BackGroundMusicCommand command, string track, bool loops)
		{
			// The sound and audio objects are process-wide singletons, so the sound setting is
			// saved here and put back in the finally block.
			GameSounds sounds = GameSounds.SharedGameSounds;
			CCSimpleAudioEngine engine = CCSimpleAudioEngine.SharedEngine;
			bool sound = GameData.SharedData.SoundFxOn;
			try
			{
				sounds.RunBackgroundMusicCommand(command);
				Assert.Equal(track, engine.BackgroundMusic);
				Assert.Equal(loops, engine.IsBackgroundMusicLooping);
				float volume = engine.BackgroundMusicVolume;
				// Halving the volume makes any restore by KeepCurrent visible.
				engine.BackgroundMusicVolume = volume / 2;
				sounds.RunBackgroundMusicCommand(BackGroundMusicCommand.KeepCurrent);
				Assert.Equal(track, engine.BackgroundMusic);
				// KeepCurrent keeps the same track and restores the volume from before it was
				// halved.
				Assert.Equal(volume, engine.BackgroundMusicVolume);
				sounds.RunBackgroundMusicCommand(BackGroundMusicCommand.Silence);
				Assert.Null(engine.BackgroundMusic);
				// Music switched on again brings the silenced track back.
				GameData.SharedData.SoundFxOn = true;
				sounds.ToggleBackgroundMusic();
				Assert.Equal(track, engine.BackgroundMusic);
			}
			finally
			{
				// Runs even after a failed assertion, so other tests do not start with this test's
				// setting or track still active.
				GameData.SharedData.SoundFxOn = sound;
				sounds.StopBackgroundMusic();
			}
		}

		[Fact]
		public void EffectsPlayOnlyWhileVoiceAndEffectsAreOn()
		{
			GameData data = GameData.SharedData;
			bool voice = data.VoiceFxOn;
			// This is a live view of the engine's list, so its Count is read again after each
			// call.
			IReadOnlyList<string> played = CCSimpleAudioEngine.SharedEngine.PlayedEffects;
			try
			{
				data.VoiceFxOn = false;
				int count = played.Count;
				GameSounds.SharedGameSounds.PlayCrystalCollection();
				// With voice off, no effect is added to the played list.
				Assert.Equal(count, played.Count);
				data.VoiceFxOn = true;
				GameSounds.SharedGameSounds.PlayCrystalCollection();
				// With voice on, the crystal sound is the newest entry in the list.
				Assert.Equal("Sounds/collect_crystal.wav", played.Last());
			}
			finally
			{
				data.VoiceFxOn = voice;
			}
		}
	}
}
