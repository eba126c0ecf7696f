// Stand-in for Xamarin.Android's manifest enums used by [Activity].
using System;

namespace Android.Content.PM
{
    [Flags]
    public enum ConfigChanges
    {
        Keyboard = 1,
        KeyboardHidden = 2
    }

    public enum LaunchMode
    {
        SingleInstance = 1
    }

    public enum ScreenOrientation
    {
        Landscape = 1
    }
}
