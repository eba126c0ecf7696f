/*
 * Transparent activity whose only job is showing an interstitial ad kept in static state. GameAd
 * must be assigned before this activity is created, because OnCreate calls Show on it directly.
 * The static Activity property points at the live instance from creation until destruction.
 */
using Android.App;
using Android.Content;
using Android.OS;
using Android.Runtime;
using Android.Graphics;
using Android.Content.PM;
using Android.Gms.Ads;

namespace Alien
{
    [Activity(Label = "Ad",
        ConfigurationChanges=ConfigChanges.Keyboard | ConfigChanges.KeyboardHidden,
        Theme="@style/Theme.Transparent",
        AlwaysRetainTaskState =true)]

    
    public class AndroidAdActivity : Activity
    {
        public static int Level = 1;
        public static int Stage = 1;
        public static bool IsAdLoaded = false;
        public static InterstitialAd GameAd { get; set; }
        public static AndroidAdActivity Activity { get; set; }       

        protected override void OnCreate(Bundle bundle)
        {
            base.OnCreate(bundle);

                SetContentView(Resource.Layout.Game);

                Activity = this;

                GameAd.Show();
            
        }

        protected override void OnResume()
        {
            base.OnResume();
        }
        protected override void OnDestroy()
        {
            base.OnDestroy();
            // Cleared so the static reference does not outlive the destroyed activity.
            Activity = null;
        }
    }
}
