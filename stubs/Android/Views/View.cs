// Stand-in for Xamarin.Android's View: the game's surface; there is no screen, so it only keeps its flags.
namespace Android.Views
{
    public class View
    {
        public bool KeepScreenOn { get; set; }
    }
}
