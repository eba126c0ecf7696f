/*
 * Scenes report which music command to apply on enter and on exit.
 */
namespace Alien
{
	public interface IBackgoundSound
	{
		// interface methods
		BackGroundMusicCommand GetMusicCommandOnEnter ();
		BackGroundMusicCommand GetMusicCommandOnExit ();
		void OnEnterTransitionDidFinish ();
		void OnExit ();
	}
}
