// Stand-in for MonoGame's SurfaceFormat: the pixel formats the game names.
namespace Microsoft.Xna.Framework.Graphics
{
    public enum SurfaceFormat
    {
        Color,
        Bgr565,
        Bgra5551,
        Bgra4444,
        Bgra32
    }
}
