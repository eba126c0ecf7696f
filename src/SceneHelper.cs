using Cocos2D;

namespace Alien
{
    /// <summary>
    /// Wraps a layer in a new scene of its own.
    /// </summary>
    public static class SceneHelper
    {
        public static CCScene Create(CCNode layer)
        {
            CCScene scene = new CCScene();
            scene.AddChild(layer);
            return scene;
        }
    }
}
