/*
 * Singleton that starts loading a stage, either directly or by way of a full-page ad.
 * TryLoadWithAd asks AdResolver whether an ad is due. If so, it resets the load counter and hands
 * off to Program.ShowAd, and that path returns through LoadWithAd. Otherwise it loads straight
 * away. Both paths keep the new StageLoadingLayer in CurrentLoadingLayer.
 */
using System.Xml.Serialization;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.Input.Touch;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;

using Cocos2D;
using Alien;

namespace Alien
{
    public class GameLoader
    {
        private static GameLoader instance;

        public static GameLoader Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new GameLoader ();
                }

                return instance;
            }
        }

        public void TryLoadWithAd(int level, int stage)
        {
            // Check if we should even show ad???
            AdResolver adResolver = AdResolver.Instance;

            if (adResolver.ShouldLoadAd){
                // Restarting the count that ShouldLoadAd compares against its threshold spaces ads
                // apart by several loads.
                GameData.SharedData.NumberGameLoaded = 0;
                Program.ShowAd (level, stage);
            }
            else
            {
                Load (level, stage);
            }
        }

        public StageLoadingLayer CurrentLoadingLayer;

        private void Load(int level, int stage)
        {
            CurrentLoadingLayer = new StageLoadingLayer (level, 
                stage,
                false);

            // No transition is used here, and the layer's Scene schedules Proceed after 0.2
            // seconds.
            CCDirector.SharedDirector.ReplaceScene (CurrentLoadingLayer.Scene);
        }

        public void LoadWithAd(int level, int stage)
        {
            CurrentLoadingLayer = new StageLoadingLayer (level, 
                stage,
                true);

            // A one-second fade through black follows, and this layer's Scene opens the ad screen
            // after 1.5 seconds.
            CCTransitionFade fade = new CCTransitionFade (1, CurrentLoadingLayer.Scene, CCTypes.CCBlack);

            CCDirector.SharedDirector.ReplaceScene (fade);
        }
    }
}
