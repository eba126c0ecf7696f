/*
 * Holds intro screens on a lazily created singleton stack and plays them one at a time. Push
 * stores an array so its first element comes out first. MakeTransition pops the next intro and
 * fades to its scene through black over FadeTime seconds. It does nothing when the stack is empty.
 */
using System.Collections.Generic;

using Microsoft.Xna.Framework;

using Cocos2D;
using CocosDenshion;
using Box2D.Collision.Shapes;
using Box2D.Dynamics;
using Box2D.Dynamics.Joints;
using Box2D.Common;


namespace Alien
{
    /// <summary>
    /// Controls the intro sequence of the game.
    /// </summary>
    public class IntroManager
    {
        public static IntroManager Instance
        {
            get
            {
                if (instance == null)
                    instance = new IntroManager();
                return instance;
            }
        }
        private static IntroManager instance;

        /// <summary>
        /// Fade duration in seconds, passed to CCTransitionFade.
        /// </summary>
        public const float FadeTime = 1f;

        private Stack<IntroBase> intros;

        private IntroManager()
        {
            intros = new Stack<IntroBase>();
        }

        public void Push(IntroBase[] intros)
        {
            // Pushing in reverse leaves intros[0] on top, so [A,B,C] pops A, then B, then C.
            for (int i = intros.Length - 1; i >= 0; --i)
            {
                Logger.Print(this.GetType(), "Adding intro: " + intros[i].GetType());
                this.intros.Push(intros[i]);
            }
        }

        public void Clear()
        {
            if (this.intros.Count > 0)
            {
                this.intros.Clear();
            }
        }

        /// <summary>
        /// Returns null instead of throwing when the stack is empty.
        /// </summary>
        public IntroBase Pop()
        {
            if (!this.HasMore())
                return null;

            return this.intros.Pop();
        }

        public bool HasMore()
        {
            return this.intros.Count > 0;
        }

        public void MakeTransition(float dt)
        {
            if (HasMore())
            {
                // The intro is consumed even if its scene is null, so the current scene stays and
                // that intro is skipped.
                CCScene newScene = Pop().GetScene();
                if (newScene != null)
                {
                    CCColor3B fadeColor = new CCColor3B(Microsoft.Xna.Framework.Color.Black);
                    CCTransitionFade transition = new CCTransitionFade(IntroManager.FadeTime, newScene, fadeColor);
                    CCDirector.SharedDirector.ReplaceScene(transition);
                }
            }
        }

    }
}
