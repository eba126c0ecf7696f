/*
 * Callbacks a menu uses to report stage, intro and option selections.
 */
namespace Alien
{
	public interface IGameMenuSelectionPressed
	{
		void OnSelectionStagesNodePressed();
		void OnSelectionIntroNodePressed();
		void OnSelectionOptionNodePressed();
	}
}
