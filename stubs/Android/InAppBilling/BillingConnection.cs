// Stand-in for Xamarin.InAppBilling's connection to the billing service: purchase requests, answered by BillingStore.
using System;
using Android.App;
using Android.Content;

namespace Xamarin.InAppBilling
{
    public class BillingConnection
    {
        internal const string ProductIdExtra = "productId";

        public bool IsConnected { get; private set; }

        public void Connect()
        {
            IsConnected = true;
        }

        public void Disconnect()
        {
            IsConnected = false;
        }

        /// <summary>Opens the store for the product; its answer reaches the activity's OnActivityResult.</summary>
        public void RequestPurchase(Activity activity, string productId, int requestCode)
        {
            RequireConnection();
            var intent = new Intent().SetClass(activity, typeof(StoreActivity));
            intent.Extras[ProductIdExtra] = productId;
            activity.StartActivityForResult(intent, requestCode);
        }

        /// <summary>The product a store answer reports bought, or null when nothing was bought.</summary>
        public static string GetPurchasedProduct(Result resultCode, Intent data)
        {
            if (resultCode != Result.Ok || data == null)
                return null;
            string productId;
            data.Extras.TryGetValue(ProductIdExtra, out productId);
            return productId;
        }

        private void RequireConnection()
        {
            if (!IsConnected)
                throw new InvalidOperationException("The billing service is not connected.");
        }
    }
}
