/*
 * Relays the ad SDK's load, open, close and leave-application callbacks to C# events, raising each
 * event before calling the base handler; a failed load raises nothing and clears the shared
 * AndroidAdActivity.GameAd instead.
 */
using Android.Gms.Ads;

namespace Alien
{
	internal class AdLoadedListener : AdListener
	{
		public event AdLoadedEvent AdLoaded;
		public event AdClosedEvent AdClosed;
		public event AdOpenedEvent AdOpened;
		public event AdLeftApplicationEvent AdLeftApplication;

		public override void OnAdLoaded()
		{
			// An event with no subscribers is null, so each callback checks it before invoking.
			if (AdLoaded != null) 
			{
				AdLoaded.Invoke ();
			}

			base.OnAdLoaded ();
		}

		public override void OnAdClosed()
		{
			if (AdClosed != null) 
			{
				AdClosed.Invoke ();
			}

			base.OnAdClosed ();
		}

		public override void OnAdOpened() 
		{
			if (AdOpened != null) 
			{
				AdOpened.Invoke ();
			}

			base.OnAdOpened ();
		}

		public override void OnAdLeftApplication()
		{
			if (AdLeftApplication != null) 
			{
				AdLeftApplication.Invoke ();
			}

			base.OnAdLeftApplication ();
		}

		public override void OnAdFailedToLoad (int p0)
		{
			base.OnAdFailedToLoad (p0);
			AndroidAdActivity.GameAd = null;
		}
	}
}
