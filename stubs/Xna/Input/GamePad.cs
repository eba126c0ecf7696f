// Stand-in for MonoGame's GamePad on Android: only the Back button, which the device presses.
namespace Microsoft.Xna.Framework.Input
{
    public enum ButtonState
    {
        Released,
        Pressed
    }

    public struct GamePadButtons
    {
        public ButtonState Back;
    }

    public struct GamePadState
    {
        public GamePadButtons Buttons;
    }

    public static class GamePad
    {
        private static bool backPressed;

        /// <summary>Reports Back pressed once after each press by the device, then released.</summary>
        public static GamePadState GetState(PlayerIndex playerIndex)
        {
            var state = new GamePadState();
            state.Buttons.Back = backPressed ? ButtonState.Pressed : ButtonState.Released;
            backPressed = false;
            return state;
        }

        /// <summary>Device side: the Back button was pressed.</summary>
        public static void PressBack()
        {
            backPressed = true;
        }
    }
}
