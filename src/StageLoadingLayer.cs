/*
 * Black full-screen layer with a Loading label, shown while a stage is prepared. Reading Scene
 * wraps the layer in a new scene and schedules one step. That step is opening the ad activity when
 * LoadAdOnStart is set, or otherwise Proceed. Proceed asks GameLayer to build the stage scene and
 * swaps it in through OnStageSceneCreated. StartLoadingStage lets callers run Proceed immediately
 * or after half a second.
 */
using System.Xml.Serialization;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.Input.Touch;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;

using Cocos2D;
using Alien;
using Android.Content;

namespace Alien
{
    public class StageLoadingLayer : CMCCLayerColor
    {
        private int Level
        {
            get;
            set;
        }

        private int Stage
        {
            get;
            set;
        }

        private bool LoadAdOnStart
        {
            get;
            set;
        }

        private bool AutoTransition
        {
            get;
            set;
        }

        /// <summary>
        /// Each read creates a new scene, adds this layer to it and schedules another one-shot
        /// callback, so callers read it only once.
        /// </summary>
        public CCScene Scene
        {
            get
            {
                var result = new CCScene ();

                result.AddChild (this);

                // On the ad path nothing in this class calls Proceed, so Proceed or
                // StartLoadingStage must be called from outside to continue to the stage.
                if (LoadAdOnStart)
                {
                    ScheduleOnce ((float dt)=>{
                        LoadAdScreen ();
                    }, 1.5f);

                }
                else
                {
                    ScheduleOnce ((float dt)=>{
                        Proceed ();
                    }, 0.2f);
                }

                return result;
            }
        }

        public StageLoadingLayer(int level, int stage, bool loadAdOnStart) : this(level, stage, loadAdOnStart, false)
        {

        }

        public StageLoadingLayer(int level, int stage, bool loadAdOnStart, bool autoTransition)
        {
            Level = level;
            Stage = stage;
            LoadAdOnStart = loadAdOnStart;
            AutoTransition = autoTransition;

            this.Color = new CCColor3B (Microsoft.Xna.Framework.Color.Black);
            // Full opacity keeps the previous scene from showing through during the load.
            this.Opacity = 255;
            this.TouchEnabled = false;

            AddLoadingLabel ();
        }

        private void AddLoadingLabel()
        {
            // Add our loading label
            var loadingLabel = new CCLabel ("Loading...", "MarkerFelt", 22);
            // Centres the label using the director's current window size.
            loadingLabel.Position = CCDirector.SharedDirector.WinSize.Center;
            loadingLabel.Color = new CCColor3B (Microsoft.Xna.Framework.Color.LightGray);

            AddChild (loadingLabel);
        }

        public void StartLoadingStage(bool shouldDelay)
        {
            if (shouldDelay)
            {
                AddLoadingLabel ();
                ScheduleOnce ((float dt)=>{
                    Proceed ();
                }, 0.5f);
            }
            else
            {
                Proceed ();
            }
        }

        private void LoadAdScreen()
        {
            Intent intent = new Intent ();
            intent.SetClass (Program.GameActivity, typeof(AndroidAdActivity));
            // ReorderToFront brings an existing ad activity forward rather than starting a second
            // instance.
            intent.SetFlags (ActivityFlags.ReorderToFront);
            Program.GameActivity.StartActivity (intent);
            // Matching hold animations keep the game screen still while the ad activity appears.
            Program.GameActivity.OverridePendingTransition (Resource.Layout.hold, Resource.Layout.hold);
        }

        public void Proceed()
        {
            // GameLayer hands back the finished scene through the callback, and the loading screen
            // stays visible until then.
            GameLayer.LoadScene (Level, Stage, OnStageSceneCreated);
        }

        private void OnStageSceneCreated (CCScene scene)
        {
            CCDirector.SharedDirector.ReplaceScene (scene);
        }
    }
}
