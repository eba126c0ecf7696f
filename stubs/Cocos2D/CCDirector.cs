// Stand-in for Cocos2D-XNA's director, draw manager, touch, fade transition and application (no renderer): scene stack, main loop, touch dispatch, scene description.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using CocosDenshion;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input.Touch;

namespace Cocos2D
{
    public class CCDirector
    {
        private static readonly CCDirector shared = new CCDirector();
        private readonly List<CCScene> scenes = new List<CCScene>();
        private readonly Dictionary<int, CCMenuItem> claimedTouches = new Dictionary<int, CCMenuItem>();
        private CCScene running, next;
        private bool cleanupOld;
        private double animationInterval;

        private CCDirector()
        {
            AnimationInterval = 1.0 / 60;
        }

        public static CCDirector SharedDirector
        {
            get { return shared; }
        }

        public CCSize WinSize
        {
            get { return CCDrawManager.DesignSize; }
        }

        public CCScene RunningScene
        {
            get { return running; }
        }

        internal List<CCScene> Scenes
        {
            get { return scenes; }
        }

        /// <summary>Sets the running game's frame time, as on the engine.</summary>
        public double AnimationInterval
        {
            get { return animationInterval; }
            set
            {
                animationInterval = value;
                if (CCApplication.s_pSharedApplication != null)
                {
                    CCApplication.s_pSharedApplication.Game.TargetElapsedTime = TimeSpan.FromTicks((long)(value * TimeSpan.TicksPerSecond));
                }
            }
        }

        public CCDirectorProjection Projection { get; set; }

        public bool IsPaused { get; private set; }

        public bool CanPopScene
        {
            get { return scenes.Count > 1; }
        }

        /// <summary>
        /// The body is empty in this stub, so the call sets nothing up. The engine's director
        /// prepares its view and default drawing state here.
        /// </summary>
        public void SetOpenGlView()
        {
        }

        /// <summary>Stops schedules and actions; touches still arrive.</summary>
        public void Pause()
        {
            IsPaused = true;
        }

        public void Resume()
        {
            IsPaused = false;
        }

        #region Scene stack (a switch happens at the start of the next frame)
        /// <summary>Starts the stack afresh with the scene (a running one leaves, as by ReplaceScene).</summary>
        public void RunWithScene(CCScene scene)
        {
            scenes.Clear();
            ReplaceScene(scene);
        }

        public void ReplaceScene(CCScene scene)
        {
            if (scenes.Count == 0)
            {
                scenes.Add(scene);
            }
            scenes[scenes.Count - 1] = scene;
            next = scene;
            cleanupOld = true;
        }

        /// <summary>The scene below leaves the screen but stays on the stack.</summary>
        public void PushScene(CCScene scene)
        {
            scenes.Add(scene);
            next = scene;
            cleanupOld = false;
        }

        public void PopScene()
        {
            if (scenes.Count < 2)
            {
                return;
            }
            scenes.RemoveAt(scenes.Count - 1);
            next = scenes[scenes.Count - 1];
            cleanupOld = true;
        }

        /// <summary>One frame: the pending scene switch, then (unless paused) schedules and actions.</summary>
        internal void MainLoop(float dt)
        {
            if (next != null)
            {
                SwitchScene();
            }
            if (!IsPaused)
            {
                CCScheduler.Tick(dt);
            }
        }

        private void SwitchScene()
        {
            CCScene old = running;
            CCScene scene = next;
            next = null;
            running = scene;
            CCTransitionFade fadeIn = scene as CCTransitionFade;
            if (fadeIn != null)
            {
                // The transition takes the old scene off itself.
                fadeIn.OutScene = old;
            }
            else if (old != null)
            {
                old.OnExitTransitionDidStart();
                old.OnExit();
                if (cleanupOld)
                {
                    old.Cleanup();
                }
            }
            CCTransitionFade fadeOut = old as CCTransitionFade;
            if (fadeOut == null || fadeOut.InScene != scene)
            {
                scene.OnEnter();
                scene.OnEnterTransitionDidFinish();
            }
        }
        #endregion

        #region Touches
        /// <summary>A screen point (pixels, origin top-left) in design GL coordinates (origin bottom-left).</summary>
        public CCPoint ConvertToGl(CCPoint screenPoint)
        {
            CCSize win = WinSize;
            float scale = CCDrawManager.FrameSize.Height / win.Height;
            return new CCPoint(screenPoint.X / scale, win.Height - screenPoint.Y / scale);
        }

        /// <summary>A touch on a menu item is the item's; other touches go to the touch-enabled layers.</summary>
        internal void TouchBegan(CCTouch touch)
        {
            if (running == null || running is CCTransitionFade)
            {
                return;
            }
            CCMenuItem item = MenuItemAt(touch.Location);
            if (item != null)
            {
                claimedTouches[touch.Id] = item;
                item.Selected();
                return;
            }
            ToLayers(touch, (layer, touches) => layer.TouchesBegan(touches));
        }

        /// <summary>A menu item is activated when its touch ends on it.</summary>
        internal void TouchEnded(CCTouch touch)
        {
            CCMenuItem item;
            if (claimedTouches.TryGetValue(touch.Id, out item))
            {
                claimedTouches.Remove(touch.Id);
                item.Unselected();
                if (MenuItemAt(touch.Location) == item)
                {
                    item.Activate();
                }
                return;
            }
            if (running == null || running is CCTransitionFade)
            {
                return;
            }
            ToLayers(touch, (layer, touches) => layer.TouchesEnded(touches));
        }

        /// <summary>Hands a touch to the running, touch-enabled layers.</summary>
        private void ToLayers(CCTouch touch, Action<CCLayer, List<CCTouch>> handler)
        {
            List<CCTouch> touches = new List<CCTouch> { touch };
            foreach (CCLayer layer in TouchLayers())
            {
                if (layer.IsRunning && layer.TouchEnabled)
                {
                    handler(layer, touches);
                }
            }
        }

        /// <summary>The top-most enabled menu item, shown with all its ancestors, under the point.</summary>
        private CCMenuItem MenuItemAt(CCPoint point)
        {
            List<CCNode> nodes = new List<CCNode>();
            InDrawOrder(running, nodes, true);
            for (int i = nodes.Count - 1; i >= 0; i--)
            {
                CCMenuItem item = nodes[i] as CCMenuItem;
                if (item != null && item.Parent is CCMenu && item.Enabled && item.IsRunning && item.WorldBoundingBox.Contains(point))
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>The running tree's touch-enabled layers, top-most first.</summary>
        private List<CCLayer> TouchLayers()
        {
            List<CCNode> nodes = new List<CCNode>();
            InDrawOrder(running, nodes, false);
            List<CCLayer> layers = new List<CCLayer>();
            for (int i = nodes.Count - 1; i >= 0; i--)
            {
                CCLayer layer = nodes[i] as CCLayer;
                if (layer != null && layer.TouchEnabled && layer.IsRunning)
                {
                    layers.Add(layer);
                }
            }
            return layers;
        }

        /// <summary>Children below z 0, then the node, then the other children.</summary>
        private static void InDrawOrder(CCNode node, List<CCNode> nodes, bool visibleOnly)
        {
            if (visibleOnly && !node.Visible)
            {
                return;
            }
            List<CCNode> children = node.children;
            int i = 0;
            for (; i < children.Count && children[i].ZOrder < 0; i++)
            {
                InDrawOrder(children[i], nodes, visibleOnly);
            }
            nodes.Add(node);
            for (; i < children.Count; i++)
            {
                InDrawOrder(children[i], nodes, visibleOnly);
            }
        }
        #endregion

        #region Description
        /// <summary>
        /// In place of drawing: one line per visible node, indented by depth, with its class, name or
        /// tag, position, size, texture or frame, label text; then the background music.
        /// </summary>
        public string DescribeRunningScene()
        {
            StringBuilder text = new StringBuilder();
            if (running == null)
            {
                text.AppendLine("(no running scene)");
            }
            else
            {
                Describe(running, 0, text);
            }
            text.AppendLine("music: " + CCSimpleAudioEngine.SharedEngine.Describe());
            return text.ToString();
        }

        private static void Describe(CCNode node, int depth, StringBuilder text)
        {
            if (node == null || !node.Visible)
            {
                return;
            }
            text.Append(' ', depth * 2).Append(node.GetType().Name);
            if (node.Name != null)
            {
                text.Append(" \"").Append(node.Name).Append('"');
            }
            if (node.Tag != -1)
            {
                text.Append(" #").Append(node.Tag);
            }
            CCSize size = node.ContentSize;
            text.AppendFormat(CultureInfo.InvariantCulture, " at ({0:0.#}, {1:0.#}) size {2:0.#}x{3:0.#}", node.PositionX + 0f, node.PositionY + 0f, size.Width, size.Height);
            if (node.ScaleX != 1 || node.ScaleY != 1)
            {
                text.AppendFormat(CultureInfo.InvariantCulture, " scale {0:0.##}", node.ScaleX);
            }
            CCSprite sprite = node as CCSprite;
            CCTexture2D texture = sprite != null ? sprite.Texture : node is CCSpriteBatchNode ? ((CCSpriteBatchNode)node).Texture
                                : node is CCParticleSystem ? ((CCParticleSystem)node).Texture : null;
            if (sprite != null && sprite.FrameName != null)
            {
                text.Append(" frame ").Append(sprite.FrameName);
            }
            else if (texture != null)
            {
                text.Append(" texture ").Append(texture.Name);
            }
            if (node is CCLabel)
            {
                text.Append(" text \"").Append(((CCLabel)node).Text).Append('"');
            }
            if (node is CCMenuItem && !((CCMenuItem)node).Enabled)
            {
                text.Append(" disabled");
            }
            text.AppendLine();
            foreach (CCNode child in node.children)
            {
                Describe(child, depth + 1, text);
            }
            if (node is CCTransitionFade)
            {
                Describe(((CCTransitionFade)node).InScene, depth + 1, text);
            }
        }
        #endregion
    }

    /// <summary>
    /// Shows its scene after its duration: the scene enters at once, the old one leaves, and when the
    /// time is up the director replaces the transition by the scene.
    /// </summary>
    public class CCTransitionFade : CCScene
    {
        private readonly float duration;
        internal readonly CCScene InScene;
        internal CCScene OutScene;

        public CCTransitionFade(float duration, CCScene scene, CCColor3B color)
        {
            this.duration = duration;
            InScene = scene;
            // The colour is only stored and nothing is drawn, so the transition just waits for its
            // duration. The engine's CCTransitionFade fades the old scene out to this colour and
            // then fades the new scene in.
            Color = color;
        }

        public override void OnEnter()
        {
            base.OnEnter();
            if (OutScene != null)
            {
                OutScene.OnExitTransitionDidStart();
            }
            InScene.OnEnter();
            ScheduleOnce(Finish, duration);
        }

        private void Finish(float dt)
        {
            CCDirector.SharedDirector.ReplaceScene(InScene);
        }

        public override void OnExit()
        {
            base.OnExit();
            if (OutScene != null)
            {
                OutScene.OnExit();
                OutScene.Cleanup();
                OutScene = null;
            }
            if (CCDirector.SharedDirector.RunningScene == InScene)
            {
                InScene.OnEnterTransitionDidFinish();
            }
            else
            {
                InScene.OnExit();
                InScene.Cleanup();
            }
        }
    }

    public static class CCDrawManager
    {
        private static CCSize designSize;

        static CCDrawManager()
        {
            FrameSize = new CCSize(1024, 576);
        }

        /// <summary>The screen in pixels.</summary>
        public static CCSize FrameSize { get; private set; }

        /// <summary>The design size set last, or the screen's until one is set.</summary>
        internal static CCSize DesignSize
        {
            get { return designSize.Height > 0 ? designSize : FrameSize; }
        }

        /// <summary>
        /// Only the back buffer size is read here. The game and the orientation are ignored,
        /// whereas the engine also sets up the graphics device and the orientation.
        /// </summary>
        public static void InitializeDisplay(Game game, GraphicsDeviceManager graphics, DisplayOrientation orientation)
        {
            FrameSize = new CCSize(graphics.PreferredBackBufferWidth, graphics.PreferredBackBufferHeight);
        }

        /// <summary>Fixed height: the design width follows the screen's aspect ratio.</summary>
        public static void SetDesignResolutionSize(float width, float height, CCResolutionPolicy policy)
        {
            // The width and the policy are ignored, so every call acts as a fixed-height policy: a
            // 1024x576 frame with height 320 gives a design size of about 568.9x320. The engine
            // applies whichever policy is passed in.
            designSize = new CCSize(FrameSize.Width * height / FrameSize.Height, height);
        }
    }

    public class CCTouch
    {
        /// <summary>A touch at a screen point (pixels, origin top-left).</summary>
        public CCTouch(int id, float x, float y)
        {
            Id = id;
            MoveTo(x, y);
        }

        public int Id { get; private set; }

        /// <summary>Design GL coordinates, origin bottom-left.</summary>
        public CCPoint Location { get; private set; }

        /// <summary>Screen pixels, origin top-left.</summary>
        public CCPoint LocationInView { get; private set; }

        internal void MoveTo(float x, float y)
        {
            LocationInView = new CCPoint(x, y);
            Location = CCDirector.SharedDirector.ConvertToGl(LocationInView);
        }
    }

    /// <summary>The game component that runs the director: touches, then one main-loop frame, each update.</summary>
    public abstract class CCApplication : DrawableGameComponent
    {
        protected internal static CCApplication s_pSharedApplication;
        private readonly Dictionary<int, CCTouch> touches = new Dictionary<int, CCTouch>();

        protected CCApplication(Game game, GraphicsDeviceManager graphics) : base(game)
        {
            game.Activated += (sender, e) => ApplicationWillEnterForeground();
            game.Deactivated += (sender, e) => ApplicationDidEnterBackground();
        }

        public override void Initialize()
        {
            base.Initialize();
            InitInstance();
            ApplicationDidFinishLaunching();
        }

        public virtual bool InitInstance()
        {
            return true;
        }

        public abstract bool ApplicationDidFinishLaunching();

        public abstract void ApplicationDidEnterBackground();

        public abstract void ApplicationWillEnterForeground();

        public override void Update(GameTime gameTime)
        {
            base.Update(gameTime);
            foreach (TouchLocation location in TouchPanel.GetState())
            {
                HandleTouch(location);
            }
            CCDirector.SharedDirector.MainLoop((float)gameTime.ElapsedGameTime.TotalSeconds);
        }

        private void HandleTouch(TouchLocation location)
        {
            CCDirector director = CCDirector.SharedDirector;
            CCTouch touch;
            if (location.State == TouchLocationState.Pressed)
            {
                touch = new CCTouch(location.Id, location.Position.X, location.Position.Y);
                touches[location.Id] = touch;
                director.TouchBegan(touch);
            }
            else if (touches.TryGetValue(location.Id, out touch))
            {
                // A moved touch only updates its location here, so layers never get TouchesMoved
                // calls, unlike the engine, which also dispatches moves.
                touch.MoveTo(location.Position.X, location.Position.Y);
                if (location.State == TouchLocationState.Released)
                {
                    touches.Remove(location.Id);
                    director.TouchEnded(touch);
                }
            }
        }
    }
}
