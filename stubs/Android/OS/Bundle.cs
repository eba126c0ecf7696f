// Stand-in for Xamarin.Android's Bundle: saved state; this device never saves any, so it is always null here.
namespace Android.OS
{
    public class Bundle
    {
    }
}
