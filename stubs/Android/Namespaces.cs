// Stand-in for the Xamarin.Android and Google Play namespaces the game imports and uses nothing from.
// A compiled namespace exists only through its types, so each holds an internal marker.
namespace Android.Widget
{
    internal static class NamespaceMarker
    {
    }
}

namespace Android.Graphics
{
    internal static class NamespaceMarker
    {
    }
}

namespace Android.Gms.Ads.Formats
{
    internal static class NamespaceMarker
    {
    }
}
