// Stand-in for MonoGame's GraphicsDeviceManager: no graphics device, only the back buffer settings of the device's 1024x576 screen.
using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework
{
    public class GraphicsDeviceManager
    {
        public GraphicsDeviceManager(Game game)
        {
            PreferredBackBufferWidth = 1024;
            PreferredBackBufferHeight = 576;
        }

        public bool IsFullScreen { get; set; }

        public bool PreferMultiSampling { get; set; }

        public SurfaceFormat PreferredBackBufferFormat { get; set; }

        public int PreferredBackBufferWidth { get; set; }

        public int PreferredBackBufferHeight { get; set; }
    }
}
