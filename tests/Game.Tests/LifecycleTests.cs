/*
 * Tests remove ads, the interstitial ad, the pause menu, the background and low memory. Scripted
 * tests run a separate host through Device and compare `show` outputs, which Shows splits apart
 * and Clock cuts down to the stage counters to tell whether the stage clock ran. In-process tests
 * drive the launched Program with AndroidHost and set GameData, billing and network state
 * directly. They restore that state in finally blocks because later tests share the same game and
 * its singletons.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Android.App;
using Android.Net;
using Cocos2D;
using CocosDenshion;
using Xamarin.InAppBilling;
using Xunit;

namespace Alien.Tests
{
	/// <summary>Remove ads, the interstitial ad, pause in a stage, background and foreground, low memory.</summary>
	public class LifecycleTests
	{
		// Screen points (1024x576, origin top-left) of the buttons that `show` places.
		const string PauseButton = "tap 1000 544", ReplayButton = "tap 944 544", MenuButton = "tap 880 544";
		/// <summary>
		/// Points that Tap touches: the map button on the menu and the remove-ads button on the
		/// map.
		/// </summary>
		const float StagesX = 992, StagesY = 419, RemoveAdsX = 37, RemoveAdsY = 37;

		/// <summary>First run: Start on the title, Skip on the intro, then stage 1-1's Start and its tap tutorial.</summary>
		static readonly string[] FirstRunToStage = { "wait 7", "tap 992 432", "wait 4", "tap 960 448", "wait 6", "tap 512 288", "tap 512 288" };

		#region Jobs
		[Fact]
		public void RemoveAdsAsksTheStoreWhichAnswersUnpaidUntilTheTestMarksItBoughtThenTheButtonDoesNothing()
		{
			Program program = ShowMap();
			GameData data = GameData.SharedData;
			int storeVisits = 0;
			// Store visits are counted by the game losing focus: leaving for the store pauses the
			// game's activity, which raises Deactivated.
			EventHandler<EventArgs> left = (s, e) => storeVisits++;
			program.CurrentGame.Deactivated += left;
			try
			{
				Tap(RemoveAdsX, RemoveAdsY);
				Assert.Equal(1, storeVisits);
				Assert.True(data.AdEnabled);
				// The store has answered and the game's activity is on top again, with ads still
				// on.
				Assert.Same(program, ActivityStack.Top);

				BillingStore.MarkOwned("remove_ad");
				Tap(RemoveAdsX, RemoveAdsY);
				Assert.Equal(2, storeVisits);
				Assert.False(data.AdEnabled);

				Tap(RemoveAdsX, RemoveAdsY);
				Assert.Equal(2, storeVisits);
				Assert.False(data.AdEnabled);
			}
			finally
			{
				// Undo the handler, purchases and ad setting for the tests that follow.
				program.CurrentGame.Deactivated -= left;
				BillingStore.Reset();
				data.AdEnabled = true;
			}
		}

		[Fact]
		public void TheSixthStageLoadShowsTheAdAndBackFromItLoadsTheChosenStage()
		{
			var commands = new List<string>(FirstRunToStage);
			// Entering stage 1-1 is load 1, and each pause, replay and tap at the centre here adds
			// one, so five loads are reached.
			for (int load = 2; load <= 5; load++)
				commands.AddRange(new[] { PauseButton, ReplayButton, "wait 1", "tap 512 288" });
			// The sixth load, by replay, puts the ad's activity on top; Back leaves it, and the
			// stage comes up at its start screen.
			commands.AddRange(new[] { "show", PauseButton, ReplayButton, "wait 3", "show", "back", "wait 2", "show" });
			using (var device = new Device())
			{
				List<string> shows = Shows(device.Run(commands.ToArray()));
				Assert.Contains("GameLayer", shows[0]);
				Assert.Equal("activity: AdActivity\n", shows[1]);
				Assert.Contains("ForestStage", shows[2]);
				Assert.Contains("StartButtonLayer", shows[2]);
			}
		}

		[Fact]
		public void PauseShowsTheMenuResumeGoesOnReplayRestartsAndBackFromTheMenuReturnsToThePausedStage()
		{
			var commands = new List<string>(FirstRunToStage);
			// Shows 0 and 1 are the pause menu a second apart, 2 the stage after the pause button
			// again, 3 the game menu, 4 and 5 the stage after the tap at 37,539, 6 after Back from
			// the menu, and 7 after replay.
			commands.AddRange(new[] {
				PauseButton, "show", "wait 1", "show",
				PauseButton, "wait 1", "show",
				PauseButton, MenuButton, "wait 0.5", "show",
				"tap 37 539", "wait 0.5", "show", "wait 1", "show",
				MenuButton, "wait 0.5", "back", "wait 1", "show",
				ReplayButton, "wait 1", "show" });
			using (var device = new Device())
			{
				List<string> shows = Shows(device.Run(commands.ToArray()));
				Assert.Contains("option_replay_button", shows[0]);
				Assert.Contains("option_menu_button", shows[0]);
				Assert.Contains("option_play_button", shows[0]);
				Assert.Equal(Clock(shows[0]), Clock(shows[1]));

				Assert.Contains("option_pause_button", shows[2]);
				Assert.DoesNotContain("option_replay_button", shows[2]);
				Assert.NotEqual(Clock(shows[1]), Clock(shows[2]));

				Assert.Contains("GameMenuBackLayer", shows[3]);
				Assert.Contains("menu_back_default", shows[3]);
				Assert.DoesNotContain("GameLayer", shows[3]);

				// Both ways back, the tap at 37,539 and Back, land on the stage still paused, with
				// its clock unchanged.
				foreach (string stage in new[] { shows[4], shows[5], shows[6] })
				{
					Assert.Contains("option_replay_button", stage);
					Assert.Equal(Clock(shows[4]), Clock(stage));
				}

				Assert.Contains("StartButtonLayer", shows[7]);
				Assert.DoesNotContain("option_replay_button", shows[7]);
			}
		}

		[Fact]
		public void InTheBackgroundTheEngineAndMusicPauseAndComeBackButAPausedStageStaysPaused()
		{
			var commands = new List<string>(FirstRunToStage);
			// Shows 0 and 1 are in the background a second apart, 2 a second after coming back,
			// and 3 and 4 around a background trip taken while paused.
			commands.AddRange(new[] {
				"wait 1", "pause", "show", "wait 1", "show", "resume", "wait 1", "show",
				PauseButton, "show", "pause", "resume", "wait 1", "show" });
			using (var device = new Device())
			{
				List<string> shows = Shows(device.Run(commands.ToArray()));
				Assert.Contains("music: Sounds/birds.mp3 (paused)", shows[0]);
				Assert.Equal(shows[0], shows[1]);

				Assert.Contains("music: Sounds/birds.mp3 (playing)", shows[2]);
				Assert.NotEqual(Clock(shows[1]), Clock(shows[2]));

				Assert.Contains("option_replay_button", shows[4]);
				Assert.Equal(Clock(shows[3]), Clock(shows[4]));
			}
		}

		[Fact]
		public void LowMemoryEmptiesTheTextureCachesAndTheGameGoesOn()
		{
			const string background = "Menu/menu_bg";
			ShowMenu();
			Assert.NotNull(CacheManager.GetTexture(background));

			ActivityStack.LowMemory();
			Assert.Null(CacheManager.GetTexture(background));

			// The menu still answers after the caches are emptied, and the map opens.
			Tap(StagesX, StagesY);
			AndroidHost.Wait(1);
			string map = AndroidHost.Describe();
			Assert.Contains("CCMenuItemImage #1", map);
			Assert.DoesNotContain("scale 3", map);
		}
		#endregion

		#region Rules
		/// <summary>
		/// The first row meets every condition and each other row fails just one, so any single
		/// failure means no ad is due.
		/// </summary>
		[Theory]
		[InlineData(true, true, 5, true, true)]
		[InlineData(false, true, 5, true, false)]
		[InlineData(true, false, 5, true, false)]
		[InlineData(true, true, 4, true, false)]
		[InlineData(true, true, 5, false, false)]
		public void AnAdIsDueOnlyOnlineWithAdsOnAnAdLoadedAndMoreThanFourLoads(bool network, bool adsOn, int loads, bool adLoaded, bool due)
		{
			Launched();
			GameData data = GameData.SharedData;
			bool wasOn = data.AdEnabled;
			int wasLoads = data.NumberGameLoaded;
			try
			{
				ConnectivityManager.NetworkConnected = network;
				data.AdEnabled = adsOn;
				data.NumberGameLoaded = loads;
				// OnAdLoaded marks an ad ready; calling OnAdLeftApplication after it is how this
				// test makes the case without one.
				AdResolver.Instance.OnAdLoaded();
				if (!adLoaded)
					AdResolver.Instance.OnAdLeftApplication();
				Assert.Equal(due, AdResolver.Instance.ShouldLoadAd);
			}
			finally
			{
				ConnectivityManager.NetworkConnected = true;
				data.AdEnabled = wasOn;
				data.NumberGameLoaded = wasLoads;
			}
		}

		[Fact]
		public void OnlyABoughtRemoveAdAnsweringItsOwnRequestTurnsAdsOff()
		{
			Program program = Launched();
			GameData data = GameData.SharedData;
			BillingStore.Reset();
			data.AdEnabled = true;
			try
			{
				// A bought item other than remove_ad leaves ads on.
				BillingStore.MarkOwned("coins");
				IabHelper.Instance.Purchase("coins");
				Assert.True(data.AdEnabled);

				// Another part's request: its answer is not the helper's.
				BillingStore.MarkOwned("remove_ad");
				// Although remove_ad is owned, the answer to this connection's request leaves ads
				// on.
				var other = new BillingConnection();
				other.Connect();
				other.RequestPurchase(program, "remove_ad", 2000);
				Assert.True(data.AdEnabled);
			}
			finally
			{
				BillingStore.Reset();
				data.AdEnabled = true;
			}
		}

		[Theory]
		[InlineData(true)]
		[InlineData(false)]
		public void TheBackgroundPausesTheDirectorAndMusicAndTheForegroundResumesOnlyMusicThatWasPlaying(bool playing)
		{
			Program program = Launched();
			AppDelegate app = program.CurrentGame.Components.OfType<AppDelegate>().Single();
			CCSimpleAudioEngine engine = CCSimpleAudioEngine.SharedEngine;
			engine.PlayBackgroundMusic("Sounds/birds.mp3", true);
			if (!playing)
				engine.PauseBackgroundMusic();

			app.ApplicationDidEnterBackground();
			Assert.True(CCDirector.SharedDirector.IsPaused);
			Assert.True(engine.IsBackgroundMusicPaused);

			app.ApplicationWillEnterForeground();
			Assert.False(CCDirector.SharedDirector.IsPaused);
			// The director always resumes, but the music plays again only if it was playing
			// before, and the track stays the same.
			Assert.Equal(playing, engine.IsBackgroundMusicPlaying());
			Assert.Equal("Sounds/birds.mp3", engine.BackgroundMusic);
		}
		#endregion

		#region Helpers
		/// <summary>The game's activity on top and in the foreground, launched if it is not there.</summary>
		static Program Launched()
		{
			if (!(ActivityStack.Top is Program))
				ActivityStack.Launch(typeof(Program));
			AndroidHost.Resume();
			return (Program)ActivityStack.Top;
		}

		/// <summary>The menu scene, as the loading screen hands it on, in the gameplay resolution.</summary>
		static Program ShowMenu()
		{
			Program program = Launched();
			ResolutionManager.SetDesignResolution(false);
			CCDirector.SharedDirector.ReplaceScene(GameMenuController.GetScene());
			AndroidHost.Frames(2);
			return program;
		}

		/// <summary>The menu's map of worlds, where the remove-ads button is, with ads on and nothing bought.</summary>
		static Program ShowMap()
		{
			BillingStore.Reset();
			GameData.SharedData.AdEnabled = true;
			Program program = ShowMenu();
			Tap(StagesX, StagesY);
			AndroidHost.Wait(1);
			return program;
		}

		static void Tap(float x, float y)
		{
			// The same point is given twice, so the touch does not move and is a tap, not a swipe.
			AndroidHost.Touch(x, y, x, y);
		}

		/// <summary>What each `show` printed, in order (the game's log lines left out).</summary>
		static List<string> Shows(string output)
		{
			var shows = new List<string>();
			bool open = false;
			// An `activity:` line is a whole show on its own and closes the open one; a CCScene or
			// CCTransitionFade line starts a show. Indented lines and the music line join the open
			// show, and the music line ends it, so later log lines stay out: CCScene, two indented
			// lines, music, then a log line give one show of four lines.
			foreach (string line in output.Replace("\r", "").Split('\n'))
			{
				if (line.StartsWith("activity: "))
				{
					shows.Add(line + "\n");
					open = false;
				}
				else if (line.StartsWith("CCScene") || line.StartsWith("CCTransitionFade"))
				{
					shows.Add(line + "\n");
					open = true;
				}
				else if (open && (line.StartsWith(" ") || line.StartsWith("music: ")))
				{
					shows[shows.Count - 1] += line + "\n";
					open = !line.StartsWith("music: ");
				}
			}
			return shows;
		}

		/// <summary>The stage's time and crystal counters, as `show` prints them.</summary>
		static string Clock(string show)
		{
			// The text from StageStatsLayer up to, but not including, the PauseButtonLayer printed
			// after it; equal clocks mean the stage time did not run between two shows.
			int start = show.IndexOf("StageStatsLayer");
			Assert.True(start >= 0, "no stage shown:\n" + show);
			return show.Substring(start, show.IndexOf("PauseButtonLayer", start) - start);
		}
		#endregion
	}
}
