// Stand-in for MonoGame's game components and GameTime: the parts a Game initialises, updates and draws each frame, and its clock.
namespace Microsoft.Xna.Framework
{
    public interface IGameComponent
    {
        void Initialize();
    }

    public class GameComponent : IGameComponent
    {
        public GameComponent(Game game)
        {
            Game = game;
        }

        public Game Game { get; private set; }

        public virtual void Initialize()
        {
        }

        public virtual void Update(GameTime gameTime)
        {
        }
    }

    public class DrawableGameComponent : GameComponent
    {
        public DrawableGameComponent(Game game)
            : base(game)
        {
        }

        public virtual void Draw(GameTime gameTime)
        {
        }
    }

    public class GameTime
    {
        public System.TimeSpan ElapsedGameTime { get; set; }
    }
}
