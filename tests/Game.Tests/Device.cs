// Test helper: runs the game through examples/AndroidHost, as its start command does, in a
// working folder of the test's own (where the game keeps its settings), and returns what it printed.
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Alien.Tests
{
	public sealed class Device : IDisposable
	{
		public string Folder { get; } = Directory.CreateTempSubdirectory("alien-").FullName;

		/// <summary>Launches the game, gives it the host's commands and returns its standard output.</summary>
		public string Run(params string[] commands)
		{
			var start = new ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "AndroidHost.dll"))
			{
				WorkingDirectory = Folder,
				RedirectStandardInput = true,
				RedirectStandardOutput = true,
				RedirectStandardError = true,
			};
			using (Process host = Process.Start(start))
			{
				var errors = new System.Collections.Generic.Queue<string>();
				host.ErrorDataReceived += (s, e) => { lock (errors) { errors.Enqueue(e.Data); if (errors.Count > 20) errors.Dequeue(); } };
				host.BeginErrorReadLine();
				host.StandardInput.WriteLine(string.Join("\n", commands));
				host.StandardInput.WriteLine("quit");
				string output = host.StandardOutput.ReadToEnd();
				Assert.True(host.WaitForExit(120000), "the host did not end");
				string errorText;
				lock (errors) { errorText = string.Join("\n", errors); }
				Assert.True(host.ExitCode == 0, "the host failed: " + errorText);
				return output;
			}
		}

		public void Dispose()
		{
			Directory.Delete(Folder, true);
		}

		/// <summary>The game launched in the test process keeps its settings in a folder of this run.</summary>
		[System.Runtime.CompilerServices.ModuleInitializer]
		internal static void UseFreshFolder()
		{
			Directory.SetCurrentDirectory(Directory.CreateTempSubdirectory("alien-tests-").FullName);
		}
	}
}
