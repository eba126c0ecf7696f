/*
 * An Android activity whose creation only runs the base Activity setup, holding an access token
 * string and a request flag that start empty and false.
 */
using Android.App;
using Android.Content;
using Android.OS;
using Android.Runtime;
using Android.Views;
using Android.Widget;

using Xamarin.InAppBilling;

namespace Alien
{
	[Activity (Label = "FacebookActivity")]			
	public class FacebookActivity : Activity
	{
		#region Members and Properties
		private string AccessToken = "";
		private bool RequestMade = false;
		#endregion

		#region Activity Cycle
		protected override void OnCreate (Bundle bundle)
		{
			base.OnCreate (bundle);
		}
		#endregion
	}
}
