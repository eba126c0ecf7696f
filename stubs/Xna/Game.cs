// Stand-in for MonoGame's Game: components, services and a game clock that the host advances one frame per Tick.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Android.App;
using Microsoft.Xna.Framework.Content;

namespace Microsoft.Xna.Framework
{
    public class Game
    {
        private readonly GameTime gameTime = new GameTime();

        public Game()
        {
            Components = new GameComponentCollection();
            Services = new GameServiceContainer();
            Content = new ContentManager();
            TargetElapsedTime = TimeSpan.FromTicks(TimeSpan.TicksPerSecond / 60);
            AndroidGameActivity activity = AndroidGameActivity.Current;
            if (activity != null)
            {
                Services.AddService(typeof(Android.Views.View), new Android.Views.View());
                activity.Game = this;
            }
        }

        public GameComponentCollection Components { get; private set; }

        public GameServiceContainer Services { get; private set; }

        public ContentManager Content { get; private set; }

        public TimeSpan TargetElapsedTime { get; set; }

        public bool IsActive { get; private set; }

        public event EventHandler<EventArgs> Activated;

        public event EventHandler<EventArgs> Deactivated;

        /// <summary>Initialises the game and returns; the host then runs the frames with Tick.</summary>
        public void Run(GameRunBehavior runBehavior)
        {
            Initialize();
            IsActive = true;
        }

        /// <summary>One frame: the clock advances by TargetElapsedTime, then Update and Draw run.</summary>
        public void Tick()
        {
            ActivityStack.Dispatch(() =>
            {
                gameTime.ElapsedGameTime = TargetElapsedTime;
                Update(gameTime);
                Draw(gameTime);
            });
        }

        protected virtual void Initialize()
        {
            // Only the components are initialised; MonoGame's Initialize also calls LoadContent,
            // which this stub lacks.
            foreach (IGameComponent component in new List<IGameComponent>(Components))
                component.Initialize();
        }

        protected virtual void Update(GameTime gameTime)
        {
            foreach (IGameComponent component in new List<IGameComponent>(Components))
            {
                // Every GameComponent updates, in collection order; MonoGame skips disabled
                // components and orders them by UpdateOrder.
                GameComponent updatable = component as GameComponent;
                if (updatable != null)
                    updatable.Update(gameTime);
            }
        }

        protected virtual void Draw(GameTime gameTime)
        {
            foreach (IGameComponent component in new List<IGameComponent>(Components))
            {
                // Every drawable component draws, in collection order; MonoGame skips invisible
                // ones and orders them by DrawOrder.
                DrawableGameComponent drawable = component as DrawableGameComponent;
                if (drawable != null)
                    drawable.Draw(gameTime);
            }
        }

        internal void OnActivated()
        {
            if (IsActive)
                return;
            IsActive = true;
            if (Activated != null)
                Activated(this, EventArgs.Empty);
        }

        internal void OnDeactivated()
        {
            if (!IsActive)
                return;
            IsActive = false;
            if (Deactivated != null)
                Deactivated(this, EventArgs.Empty);
        }
    }

    public class GameComponentCollection : Collection<IGameComponent>
    {
    }

    public class GameServiceContainer : IServiceProvider
    {
        private readonly Dictionary<Type, object> services = new Dictionary<Type, object>();

        public void AddService(Type type, object provider)
        {
            services.Add(type, provider);
        }

        public object GetService(Type type)
        {
            object provider;
            services.TryGetValue(type, out provider);
            return provider;
        }
    }
}
