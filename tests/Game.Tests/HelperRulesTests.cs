/*
 * Checks, in the game running inside the test process, that TouchHelper.IsSwipe takes only long
 * enough moves along X as swipes, and that ScheduleHelper's recursive pause freezes a grandchild's
 * schedule and action until it is resumed.
 */
using Android.App;
using Cocos2D;
using Xunit;

namespace Alien.Tests
{
	/// <summary>The rules of the game's own touch and schedule helpers, in the launched game.</summary>
	public class HelperRulesTests
	{
		public HelperRulesTests()
		{
			// The game is launched only when its activity is not already on top, so these tests
			// share one running game.
			if (!(ActivityStack.Top is Program))
				ActivityStack.Launch(typeof(Program));
			AndroidHost.Frames(1);
		}

		/// <summary>
		/// A move of 200 in either direction is a swipe and one of 50 is not, so the threshold lies
		/// between them.
		/// </summary>
		[Theory]
		[InlineData(100, 300, true)]
		[InlineData(300, 100, true)]
		[InlineData(100, 150, false)]
		[InlineData(150, 100, false)]
		public void OnlyAHorizontalMovePastTheThresholdIsASwipe(float startX, float endX, bool swipe)
		{
			Assert.Equal(swipe, TouchHelper.IsSwipe(startX, endX));
		}

		[Fact]
		public void PauseRecursivelyStopsTheSchedulesAndActionsOfEveryNodeBelowUntilResumed()
		{
			var parent = new CCNode();
			var grandchild = new CCNode();
			var child = new CCNode();
			child.AddChild(grandchild);
			parent.AddChild(child);
			CCDirector.SharedDirector.RunningScene.AddChild(parent);
			int ticks = 0;
			grandchild.Schedule(dt => ticks++);
			grandchild.RunAction(new CCMoveTo(1, new CCPoint(100, 0)));
			// Two frames let the schedule and the move start before the pause.
			AndroidHost.Frames(2);
			ScheduleHelper.PauseRecursively(parent);
			int paused = ticks;
			float x = grandchild.PositionX;
			AndroidHost.Frames(10);
			Assert.Equal(paused, ticks);
			Assert.Equal(x, grandchild.PositionX);
			ScheduleHelper.ResumeRecursively(parent);
			AndroidHost.Frames(10);
			Assert.True(ticks > paused);
			Assert.True(grandchild.PositionX > x);
		}
	}
}
