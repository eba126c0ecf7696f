// Stand-in for Google Mobile Ads' InterstitialAd: no ad server; an ad loads at once and shows as an activity until Back closes it.
using Android.App;
using Android.Content;

namespace Android.Gms.Ads
{
    public class InterstitialAd
    {
        public InterstitialAd(Context context)
        {
        }

        public string AdUnitId { get; set; }

        public AdListener AdListener { get; set; }

        public bool IsLoaded { get; private set; }

        public void LoadAd(AdRequest request)
        {
            IsLoaded = true;
            if (AdListener != null)
                AdListener.OnAdLoaded();
        }

        /// <summary>Opens the loaded ad over the current activity; an ad is shown once.</summary>
        public void Show()
        {
            if (!IsLoaded)
                return;
            IsLoaded = false;
            ActivityStack.Open(new AdActivity(this));
        }

        internal void Opened()
        {
            if (AdListener != null)
                AdListener.OnAdOpened();
        }

        internal void Closed()
        {
            if (AdListener != null)
                AdListener.OnAdClosed();
        }
    }

    public class AdRequest
    {
        private AdRequest()
        {
        }

        public class Builder
        {
            public AdRequest Build()
            {
                return new AdRequest();
            }
        }
    }
}
