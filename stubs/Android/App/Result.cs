// Stand-in for Xamarin.Android's Result: how a started activity ended.
namespace Android.App
{
    public enum Result
    {
        Canceled = 0,
        Ok = -1
    }
}
