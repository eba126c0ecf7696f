// Stand-in for the Google Play store behind Xamarin.InAppBilling: nothing can be paid on this machine; only a test's own call marks a product owned.
using System.Collections.Generic;
using Android.App;
using Android.OS;

namespace Xamarin.InAppBilling
{
    public static class BillingStore
    {
        private static readonly HashSet<string> owned = new HashSet<string>();

        /// <summary>Test side only: the account now owns the product.</summary>
        public static void MarkOwned(string productId)
        {
            owned.Add(productId);
        }

        /// <summary>Test side only: the account owns nothing again.</summary>
        public static void Reset()
        {
            owned.Clear();
        }

        internal static bool Owns(string productId)
        {
            return owned.Contains(productId);
        }
    }

    /// <summary>The store's purchase screen: it answers at once, bought only for an owned product.</summary>
    internal class StoreActivity : Activity
    {
        protected internal override void OnCreate(Bundle savedInstanceState)
        {
            base.OnCreate(savedInstanceState);
            string productId;
            LaunchIntent.Extras.TryGetValue(BillingConnection.ProductIdExtra, out productId);
            var answer = new Android.Content.Intent();
            answer.Extras[BillingConnection.ProductIdExtra] = productId;
            SetResult(productId != null && BillingStore.Owns(productId) ? Result.Ok : Result.Canceled, answer);
            Finish();
        }
    }
}
