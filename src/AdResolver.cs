/*
 * Decides whether a full-page ad is due, and tracks the one loaded ad through its listener
 * callbacks. LoadAd builds the ad and connects AdLoaded, AdClosed and AdLeftApplication to this
 * singleton. AdLoaded marks the ad ready. Either exit path clears that flag and the shared ad, so
 * the next LoadAd builds a fresh one. GameLoader reads ShouldLoadAd, and ShowAd passes control
 * back into GameLoader.LoadWithAd.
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
using Android.Net;
using System.Timers;
using Android.Gms.Ads;

namespace Alien
{
    public class AdResolver
    {
        /// <summary>
        /// The load count must be strictly greater than this value, so with 4 an ad can first be
        /// due when the count reaches 5.
        /// </summary>
        private const int AdLoadOnNumberLevelsLoaded = 4;

        private const string FullPageAdUnitId = "ca-app-pub-0000000000000000/0000000000";

        private static AdResolver instance;

        public static AdResolver Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new AdResolver ();
                }

                return instance;
            }
        }

        public bool ShouldLoadAd
        {
            get
            {
                // All four conditions must hold. AdIsLoaded is true only between an AdLoaded
                // callback and the next close or leave, so an ad that has not finished loading is
                // never reported as ready.
                var result = NetworkAvailable && Data.AdEnabled && Data.NumberGameLoaded > AdLoadOnNumberLevelsLoaded && AdIsLoaded;

                return result;
            }
        }

        private bool AdIsLoaded
        {
            get;
            set;
        }

        private GameData Data
        {
            get;
            set;
        }

        private AdResolver()
        {
            Data = GameData.SharedData;
        }

        public void OnAdLoaded()
        {
            Logger.Print (this.GetType(), "Ad Is Loaded");
            AdIsLoaded = true;
        }

        public void OnAdLeftApplication()
        {
            CCLog.Log ("Ad Left Application");
            AdIsLoaded = false;

            // Clearing the shared ad lets the next LoadAd construct a new one, since LoadAd does
            // nothing while an ad exists.
            AndroidAdActivity.GameAd = null;
        }

        public void OnAdClosed()
        {
            CCLog.Log ("Ad Closed");
            AdIsLoaded = false;

            AndroidAdActivity.GameAd = null;

            // Closing finishes the ad activity and fades back to the game activity.
            AndroidAdActivity.Activity.Finish ();
            AndroidAdActivity.Activity.OverridePendingTransition (Resource.Layout.fadein, Resource.Layout.fadeout);
        }

        public void ShowAd(int level, int stage)
        {
            // Flags the level to be loaded once the game activity resumes after the ad.
            GameData.SharedData.LoadLevelAfterResume = true;

            GameLoader.Instance.LoadWithAd(level, stage);
        }

        private AdLoadedListener CurrentListner
        {
            get;
            set;
        }

        public void LoadAd(AndroidGameActivity GameActivity)
        {
            // This guard keeps one ad and one listener at a time, so repeated calls before a close
            // or leave do nothing.
            if (AndroidAdActivity.GameAd == null) {
                AndroidAdActivity.GameAd = AndriodAdManager.ConstructFullPageAdd (GameActivity, FullPageAdUnitId);

                CurrentListner = new AdLoadedListener ();
        
                CurrentListner.AdLoaded += OnAdLoaded;
                CurrentListner.AdClosed += OnAdClosed;
                CurrentListner.AdLeftApplication += OnAdLeftApplication;

                AndroidAdActivity.GameAd.AdListener = CurrentListner;

                AndriodAdManager.CustomBuild (AndroidAdActivity.GameAd);
            }
        }

        private static bool NetworkAvailable
        {
            get
            {
                ConnectivityManager manager = (ConnectivityManager)Program.GameActivity.GetSystemService (Android.Content.Context.ConnectivityService);
                NetworkInfo info = manager.ActiveNetworkInfo;

                // When there is no active network, the info is null, and that counts as
                // unavailable.
                return info != null && info.IsAvailable;
            }
        }
    }
}
