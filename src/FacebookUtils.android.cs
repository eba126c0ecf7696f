using Android.Content;
using Android.Widget;

namespace Alien
{
	/// <summary>
	/// Facebook helper.
	/// </summary>
	public class FBHelper
	{
		/// <summary>
		/// Placeholder value that must be replaced with the real app id.
		/// </summary>
		public const string FacebookAppId = "YOUR_FACEBOOK_APP_ID";
	}
}
