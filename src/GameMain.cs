using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Cocos2D;
using System;

namespace Alien
{
#if WINDOWS || XBOX || WINDOWS_PHONE || MONOMAC || LINUX || MONOANDROID || IOS
	public class GameMain : Game
	{
        GraphicsDeviceManager graphics;

        public GameMain()
		{
            graphics = new GraphicsDeviceManager(this);

            graphics.IsFullScreen = true;

            graphics.PreferMultiSampling = false;

            graphics.PreferredBackBufferFormat = SurfaceFormat.Bgra5551;

            Content.RootDirectory = "Content";

            TargetElapsedTime = TimeSpan.FromTicks(166666);
			
            CCTexture2D.DefaultAlphaPixelFormat = SurfaceFormat.Bgra5551;

            CCDrawManager.InitializeDisplay(this, graphics, DisplayOrientation.LandscapeLeft | DisplayOrientation.LandscapeRight);

            AppDelegate lGameApp = new AppDelegate(this, graphics);

            Components.Add(lGameApp);
        }

        void ProcessBackClick()
        {
            if (CCDirector.SharedDirector.CanPopScene)
                CCDirector.SharedDirector.PopScene();
        }

        protected override void Update(GameTime gameTime)
        {
            if (GamePad.GetState(PlayerIndex.One).Buttons.Back == ButtonState.Pressed)
                ProcessBackClick();
            base.Update(gameTime);
			
        }
    }
#endif
}
