// Each world's objects do their part in a shipped stage, loaded in-process through the game's own
// loading path and played with the host's frames and touches; then the contact filters and the level
// properties that the objects rest on.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Android.App;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Xunit;

namespace Alien.Tests
{
	/// <summary>
	/// Like the stage tests, these share the process-wide game state, and each one checks named
	/// objects in a fixed shipped stage.
	/// </summary>
	public class WorldObjectTests
	{
		/// <summary>Loads a stage as the stage menu does, with the game in the foreground, and taps the start overlay away.</summary>
		static void Play(int level, int stage)
		{
			if (!(ActivityStack.Top is Program))
			{
				ActivityStack.Launch(typeof(Program));
				AndroidHost.Wait(7);
				// The logo's preload thread fills the texture cache in real time, which the host's
				// frames outrun; a stage load walks that cache.
				System.Threading.Thread.Sleep(1000);
			}
			AndroidHost.Resume();
			ResolutionManager.SetDesignResolution(false);
			GameData.SharedData.TutorialTapShown = true;
			GameData.SharedData.TutorialSwipeShown = true;
			GameData.SharedData.NumberGameLoaded = 0;
			GameLoader.Instance.TryLoadWithAd(level, stage);
			AndroidHost.Wait(1);
			// Confirms that the requested stage really loaded before the start overlay is touched
			// away.
			Assert.Equal(stage, GameData.SharedData.PlayingStage);
			AndroidHost.Touch(512, 300, 512, 300);
			AndroidHost.Wait(0.5f);
		}

		static IGameObject Obj(string name)
		{
			return GameLayer.Instance.Stage.Content.GetGameObjectByName(name);
		}

		static b2Vec2 At(string name)
		{
			return Obj(name).GetBody().Position;
		}

		static GameBody Alien
		{
			get { return GameLayer.Instance.Stage.Content.Character.GetBody(); }
		}

		static void Swipe(float dx)
		{
			AndroidHost.Touch(512 - dx, 300, 512 + dx, 300);
		}

		static void Run(float seconds, Action eachFrame)
		{
			// Counts 48 frames per game second and calls the check after each single frame, so
			// brief states are still seen.
			for (int i = 0; i < seconds * 48; i++)
			{
				AndroidHost.Frames(1);
				eachFrame();
			}
		}

		/// <summary>
		/// Walks from the runtime type up through its base types, trying a non-public instance
		/// property before a field at each level. DeclaredOnly finds private members at the type
		/// that declares them. Throws MissingMemberException when no level has the name.
		/// </summary>
		static object Private(object o, string name)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				PropertyInfo p = t.GetProperty(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly);
				if (p != null)
					return p.GetValue(o);
				FieldInfo f = t.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly);
				if (f != null)
					return f.GetValue(o);
			}
			throw new MissingMemberException(o.GetType().Name, name);
		}

		[Fact]
		public void ForestMoverHitterZoomZoneStickyWallDropTriggerAndRock()
		{
			Play(1, 10);
			float low = 99, high = 0;
			Run(1.1f, () =>
			{
				low = Math.Min(low, At("mover").y);
				high = Math.Max(high, At("mover").y);
				// The hitter keeps 4.8 units below the mover, to two decimals, on every frame.
				Assert.Equal(-4.8f, At("hitter").y - At("mover").y, 2);
			});
			// Over 1.1 seconds, the mover's height spans between 0.4 and 0.6.
			Assert.InRange(high - low, 0.4f, 0.6f);

			AndroidHost.Touch(512, 300, 512, 300);
			AndroidHost.Wait(0.5f);
			Assert.True(Alien.LinearVelocity.x > 4, "the tap fires the hitter into the character");

			AndroidHost.Wait(3);
			// Three seconds on, the zoom follow is aimed at the stage's zoomtarget object.
			Assert.Same(Obj("zoomtarget"), Private(GameLayer.Instance.Stage.Content.ZoomFollow, "ZoomTarget"));
			b2Vec2 stuck = Alien.Position;
			AndroidHost.Wait(1);
			Assert.InRange(stuck.x, 19, 25);
			// An unchanged x a second later shows the wall holds the character.
			Assert.Equal(stuck.x, Alien.Position.x);
			Assert.True(GameLayer.Instance.Stage.Content.Character.IsStuck);

			// Caught at the wall's edge, the character can stick again as the jump turns it upright or
			// lands it back on the wall: the player swipes again.
			for (int i = 0; i < 3 && Alien.Position.x < 25; i++)
			{
				Swipe(200);
				AndroidHost.Wait(1);
			}
			AndroidHost.Wait(6);
			Assert.True(Alien.Position.x > 40, "a swipe frees the character from the sticky wall");
			Assert.InRange(At("log").y, 2, 3);
			Assert.True(At("rock").x > 49, "the character rolls the rock on");
		}

		[Fact]
		public void IceWallBreaksIntoPiecesIciclesFallAndGrowBackSnowBallRolls()
		{
			Play(2, 10);
			var wall = (BreakableWall)Obj("icewall");
			SpriteObject[] pieces = { (SpriteObject)Obj("icepiece1"), (SpriteObject)Obj("icepiece2"), (SpriteObject)Obj("icepiece3") };
			List<Icicle> icicles = GameLayer.Instance.Stage.Content.Icicles.ToList();
			bool released = false, regrown = false, hiddenSolid = false;
			var fallen = new HashSet<Icicle>();
			Swipe(200);
			Run(8, () =>
			{
				// Set on any frame where the wall's body is gone while all three pieces have
				// bodies.
				released |= wall.GetBody() == null && pieces.All(p => p.GetBody() != null);
				foreach (Icicle icicle in icicles)
				{
					float y = icicle.GetBody().Position.y;
					if (y < 3)
						fallen.Add(icicle);
					// Exact float comparison: only a fallen icicle back at exactly 8.4 counts as
					// regrown.
					regrown |= fallen.Contains(icicle) && y == 8.4f;
					for (b2Fixture f = icicle.GetBody().FixtureList; f != null; f = f.Next)
						hiddenSolid |= icicle.Opacity == 0 && !f.IsSensor;
				}
			});
			Assert.True(wall.Broken);
			Assert.True(released, "the pieces stay after the wall is gone");
			Assert.All(pieces, p => Assert.Null(p.GetBody()));
			Assert.True(At("snowball").x > 14);
			Assert.NotEmpty(fallen);
			Assert.True(regrown, "the icicle hangs again after it broke");
			Assert.False(hiddenSolid, "an icicle bodies meet is one that can be seen");

			// A regrown icicle touched while it shakes on the roof breaks only once it falls.
			Icicle shaking = null;
			// Searches for up to 15 seconds for an icicle that has fallen before, is back at 8.4
			// and is fully opaque.
			for (int i = 0; i < 15 * 48 && shaking == null; i++)
			{
				AndroidHost.Frames(1);
				shaking = icicles.FirstOrDefault(icicle => fallen.Contains(icicle) && icicle.Opacity == 255 && icicle.GetBody().Position.y == 8.4f);
			}
			Alien.SetTransform(shaking.GetBody().Position, 0);
			AndroidHost.Frames(2);
			Assert.False(shaking.Broken);

			// Another world drops the ice wall's sheet from the cache, and a return to the ice loads it again.
			string sheet = wall.SpriteFileName;
			Play(1, 10);
			// Loading a forest stage removes the ice wall's sheet from the texture cache, and
			// loading the ice stage again brings it back.
			Assert.Null(CacheManager.GetTexture(sheet));
			Play(2, 10);
			Assert.NotNull(CacheManager.GetTexture(sheet));
		}

		[Fact]
		public void VolcanoLavaSinksVentsBlowAndDropPassageMoves()
		{
			Play(3, 2);
			float deepest = 99;
			Swipe(-200);
			// Records the lowest height reached while the character sinks.
			Run(6, () => deepest = Math.Min(deepest, Alien.Position.y));
			Assert.True(deepest < -3, "the character sinks into the lava");
			Assert.Equal(4, Alien.Position.x, 1);
			// The character ends near x 4 and between heights 2.9 and 3.2.
			Assert.InRange(Alien.Position.y, 2.9f, 3.2f);

			Play(3, 10);
			// Two private lookups, first Steam on the vent and then Sprite on that, reach the
			// steam sprite, which must have a width.
			var steam = (CCSprite)Private(Private(Obj("ventpulse"), "Steam"), "Sprite");
			Assert.NotEqual(0, steam.ContentSize.Width);
			float blown = 0, leap = 0, lastX = Alien.Position.x;
			Swipe(200);
			Run(10, () =>
			{
				// The speed counts only between x 29 and 40.
				if (Alien.Position.x > 29 && Alien.Position.x < 40)
					blown = Math.Max(blown, Alien.LinearVelocity.x);
				// The largest x change in a single frame, used to show the passage carrying the
				// character.
				leap = Math.Max(leap, Alien.Position.x - lastX);
				lastX = Alien.Position.x;
			});
			Assert.InRange(At("venttarget").y, 2, 3);
			Assert.False(Obj("venttarget").GetBody().IsInMotion);
			Assert.True(blown > 6, "the pulse vent speeds the rolling character up");
			Assert.True(leap > 5, "the passage moves the character on");
		}

		[Fact]
		public void DesertQuicksandSinksAndTwisterLifts()
		{
			Play(4, 2);
			float deepest = 99, sinkSpeed = 0;
			Swipe(-200);
			Run(6, () =>
			{
				deepest = Math.Min(deepest, Alien.Position.y);
				// While the quicksand reports sinking, records the character's largest speed
				// magnitude, which must be 2.5 to one decimal.
				if ((bool)Private(Obj("quicksand"), "IsSinking"))
					sinkSpeed = Math.Max(sinkSpeed, (float)Math.Sqrt(Alien.LinearVelocity.x * Alien.LinearVelocity.x + Alien.LinearVelocity.y * Alien.LinearVelocity.y));
			});
			Assert.True(deepest < -3, "the character sinks into the sand");
			Assert.Equal(2.5f, sinkSpeed, 1);
			Assert.Equal(4, Alien.Position.x, 1);

			Play(4, 3);
			float highest = 0, spin = 0;
			Swipe(200);
			Run(4, () =>
			{
				highest = Math.Max(highest, Alien.Position.y);
				spin = Math.Max(spin, Math.Abs(Alien.AngularVelocity));
			});
			Assert.True(highest > 6, "the twister lifts the character above its jump");
			Assert.True(spin < 30, "the twister spun the character at " + spin);
		}

		[Fact]
		public void MachineMoversCarryToTheirStoppersAndGearsTurn()
		{
			Play(5, 5);
			float angle = Obj("gear1").GetBody().Angle;
			Swipe(200);
			AndroidHost.Wait(13);
			// Box2D angles are in radians, so the gear turns about 26 radians in 13 seconds,
			// rounded to whole units.
			Assert.Equal(26, Obj("gear1").GetBody().Angle - angle, 0);
			Assert.InRange(Alien.Position.y, 8.5f, 9.5f);
			Assert.True(Obj("elevator").GetBody().AtLocation(At("elevatorstop"), 0.5f));
			// The elevator rests at its stopper with no vertical speed.
			Assert.Equal(0, Obj("elevator").GetBody().LinearVelocity.y);

			Play(5, 3);
			Swipe(200);
			AndroidHost.Wait(12);
			Assert.InRange(Alien.Position.y, 8.5f, 9.5f);
			Assert.True(Obj("escalator").GetBody().AtLocation(At("escalatorstop"), 0.5f));
			Assert.Equal(0, Obj("escalator").GetBody().LinearVelocity.x);
		}

		/// <summary>Puts the character at a point and names what its main fixture and its sensors touch.</summary>
		static List<string> TouchesAt(float x, float y)
		{
			// Motion is stopped before the move, so contacts come from the new position and not
			// from leftover velocity.
			Alien.StopAllMotion();
			Alien.SetTransform(new b2Vec2(x, y), 0);
			AndroidHost.Frames(1);
			// The underlying b2Body, whose contact list is walked.
			b2Body body = Alien.FixtureList.Body;
			var touches = new List<string>();
			for (var edge = body.ContactList; edge != null; edge = edge.Next)
			{
				// Each contact holds two fixtures, and the one on the character's body is taken as
				// its own.
				bool mineIsA = edge.Contact.FixtureA.Body == body;
				b2Fixture mine = mineIsA ? edge.Contact.FixtureA : edge.Contact.FixtureB;
				b2Fixture other = mineIsA ? edge.Contact.FixtureB : edge.Contact.FixtureA;
				// The body's first fixture counts as main and any other as a sensor. The other
				// side is named through its IGameObject user data.
				touches.Add(((IGameObject)other.Body.UserData).GetName() + (mine == body.FixtureList ? " main" : " sensor"));
			}
			return touches;
		}

		[Fact]
		public void ContactsFollowTheFiltersTheObjectsSet()
		{
			Play(3, 10);
			// High above the vent the character touches nothing.
			Assert.Empty(TouchesAt(27, 12));
			// Just above the vent, both the main fixture and a sensor touch it, once each after
			// Distinct.
			Assert.Equal(new[] { "ventpulse main", "ventpulse sensor" }, TouchesAt(27, 2.8f).Where(t => t.StartsWith("vent")).Distinct().OrderBy(t => t));
			// At the crystal, only the main fixture touches it.
			Assert.Equal(new[] { "crystal4 main" }, TouchesAt(54, 4.3f));
		}
	}
}
