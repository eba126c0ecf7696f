/*
 * Creates an interstitial ad for a given context and ad unit id, and offers an extension method
 * that starts loading it with a default request and returns the same ad, so the calls can be
 * chained.
 */
using Android.Content;
using Android.Gms.Ads;
using Android.Gms.Ads.Formats;

namespace Alien
{
    public static class AndriodAdManager
    {

        public static InterstitialAd ConstructFullPageAdd(Context con , string UnitID)
        {  
                return new InterstitialAd(con)
                {
                    AdUnitId = UnitID
                };
        }

        public static InterstitialAd CustomBuild(this InterstitialAd ad)
        {
            var builder = new AdRequest.Builder();
            ad.LoadAd(builder.Build());
            return ad;
        }

    }
}
