// Stand-in for Xamarin.Android's ResourceIdManager: resource ids are already final here, so there is nothing to update.
namespace Android.Runtime
{
    public static class ResourceIdManager
    {
        public static void UpdateIdValues()
        {
        }
    }
}
