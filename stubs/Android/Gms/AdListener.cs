// Stand-in for Google Mobile Ads' AdListener: the callbacks an interstitial ad reports to.
namespace Android.Gms.Ads
{
    public class AdListener
    {
        public virtual void OnAdLoaded()
        {
        }

        public virtual void OnAdClosed()
        {
        }

        public virtual void OnAdOpened()
        {
        }

        public virtual void OnAdLeftApplication()
        {
        }

        public virtual void OnAdFailedToLoad(int errorCode)
        {
        }
    }
}
