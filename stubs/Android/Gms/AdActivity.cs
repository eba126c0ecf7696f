// Stand-in for Google Mobile Ads' full-screen ad activity: it shows an interstitial until the user presses Back.
using Android.App;
using Android.OS;

namespace Android.Gms.Ads
{
    public class AdActivity : Activity
    {
        internal AdActivity(InterstitialAd ad)
        {
            Ad = ad;
        }

        internal InterstitialAd Ad { get; private set; }

        protected internal override void OnCreate(Bundle savedInstanceState)
        {
            base.OnCreate(savedInstanceState);
            Ad.Opened();
        }

        protected internal override void OnDestroy()
        {
            base.OnDestroy();
            Ad.Closed();
        }
    }
}
