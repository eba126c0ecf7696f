// Console host doing Android's part for the C# game: it launches the activity, runs the frames
// and turns the commands read from standard input into what a device would report.
using System;
using System.Globalization;
using Android.App;
using Cocos2D;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input.Touch;

public static class AndroidHost
{
	static bool background;

	static void Main()
	{
		ActivityStack.Launch(typeof(Alien.Program));
		string line;
		while ((line = Console.ReadLine()) != null)
		{
			string[] a = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
			if (a.Length == 0 || a[0].StartsWith("#"))
				continue;
			switch (a[0])
			{
				case "wait": Wait(F(a, 1)); break;
				case "tap": Touch(F(a, 1), F(a, 2), F(a, 1), F(a, 2)); break;
				case "swipe": Touch(F(a, 1), F(a, 2), F(a, 3), F(a, 4)); break;
				case "back": Back(); break;
				case "pause": Pause(); break;
				case "resume": Resume(); break;
				case "lowmemory": ActivityStack.LowMemory(); break;
				case "show": Console.WriteLine(Describe()); break;
				case "quit": return;
				default: Console.WriteLine("commands: wait S | tap X Y | swipe X1 Y1 X2 Y2 | back | pause | resume | lowmemory | show | quit"); break;
			}
		}
	}

	static float F(string[] a, int i)
	{
		return float.Parse(a[i], CultureInfo.InvariantCulture);
	}

	static Game RunningGame()
	{
		var activity = ActivityStack.Top as AndroidGameActivity;
		return background || activity == null ? null : activity.Game;
	}

	public static void Back()
	{
		ActivityStack.Back();
		Frames(2);
	}

	public static void Pause()
	{
		ActivityStack.Background();
		background = true;
	}

	public static void Resume()
	{
		background = false;
		ActivityStack.Foreground();
		Frames(1);
	}

	public static void Frames(int n)
	{
		for (int i = 0; i < n; i++)
		{
			RunningGame()?.Tick();
			// A device's frames take time: work the game starts on its own threads runs beside them.
			System.Threading.Thread.Sleep(1);
		}
	}

	public static void Wait(float seconds)
	{
		Game game = RunningGame() ?? (ActivityStack.Activities[0] as AndroidGameActivity)?.Game;
		// The game sets its own frame time, and may change it between frames.
		for (double elapsed = 0; game != null && elapsed < seconds - 1e-4; )
		{
			elapsed += game.TargetElapsedTime.TotalSeconds;
			Frames(1);
		}
	}

	public static void Touch(float x1, float y1, float x2, float y2)
	{
		const int steps = 6;
		TouchPanel.AddEvent(1, TouchLocationState.Pressed, new Vector2(x1, y1));
		Frames(1);
		for (int i = 1; i <= steps; i++)
		{
			TouchPanel.AddEvent(1, TouchLocationState.Moved, new Vector2(x1 + (x2 - x1) * i / steps, y1 + (y2 - y1) * i / steps));
			Frames(1);
		}
		TouchPanel.AddEvent(1, TouchLocationState.Released, new Vector2(x2, y2));
		Frames(2);
	}

	public static string Describe()
	{
		Activity top = ActivityStack.Top;
		return top is AndroidGameActivity ? CCDirector.SharedDirector.DescribeRunningScene() : "activity: " + top.GetType().Name;
	}
}
