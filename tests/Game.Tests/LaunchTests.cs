/*
 * Runs the game in a separate host and checks that the logo comes before the title screen, which
 * shows its title art, its start button and its music.
 */
using Xunit;

namespace Alien.Tests
{
	public class LaunchTests
	{
		[Fact]
		public void LaunchShowsTheLogoThenTheTitleScreenWithItsMusic()
		{
			using (var device = new Device())
			{
				string output = device.Run("wait 0.5", "show", "wait 7", "show");
				int title = output.IndexOf("StartGameLayer");
				Assert.True(output.IndexOf("IntroLogo") >= 0 && output.IndexOf("IntroLogo") < title);
				Assert.Contains("texture StartGame/start_game_title", output.Substring(title));
				Assert.Contains("start_game_button_default", output.Substring(title));
				Assert.Contains("music: Sounds/music_title_menu.mp3 (playing)", output.Substring(title));
				// A second run in the same folder also reaches the title.
				Assert.Contains("texture StartGame/start_game_title", device.Run("wait 7", "show"));
			}
		}
	}
}
