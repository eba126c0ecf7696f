// Stand-in for MonoGame's AndroidGameActivity: the activity that hosts a Game and tells it of pause, resume and Back.
using Android.App;
using Android.OS;
using Microsoft.Xna.Framework.Input;

namespace Microsoft.Xna.Framework
{
    public class AndroidGameActivity : Activity
    {
        /// <summary>The game activity being created or last created; a Game made now belongs to it.</summary>
        public static AndroidGameActivity Current { get; private set; }

        public Game Game { get; internal set; }

        protected internal override void OnCreate(Bundle savedInstanceState)
        {
            Current = this;
            base.OnCreate(savedInstanceState);
        }

        protected internal override void OnResume()
        {
            base.OnResume();
            if (Game != null)
                Game.OnActivated();
        }

        protected internal override void OnPause()
        {
            base.OnPause();
            if (Game != null)
                Game.OnDeactivated();
        }

        protected internal override void OnDestroy()
        {
            base.OnDestroy();
            if (Current == this)
                Current = null;
        }

        /// <summary>Back goes to the game as the GamePad's Back button; the activity stays.</summary>
        public override void OnBackPressed()
        {
            GamePad.PressBack();
        }
    }
}
