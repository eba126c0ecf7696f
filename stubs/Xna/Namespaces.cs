// Stand-in for the MonoGame namespaces the game imports and uses nothing from.
// A compiled namespace exists only through its types, so each holds an internal marker.
namespace Microsoft.Xna.Framework.Audio
{
    internal static class NamespaceMarker
    {
    }
}

namespace Microsoft.Xna.Framework.GamerServices
{
    internal static class NamespaceMarker
    {
    }
}

namespace Microsoft.Xna.Framework.Storage
{
    internal static class NamespaceMarker
    {
    }
}
