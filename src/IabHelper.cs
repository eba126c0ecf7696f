/*
 * Keeps one shared billing helper. Connect records the activity and opens the billing connection,
 * Purchase then asks the store through it under request code 1001, and the activity's result has
 * to be handed to HandleActivityResult, which turns it into the bought product. Purchase only logs
 * and returns while the connection reports itself unconnected. Results with any other request code
 * are ignored, and only remove_ad has an effect, clearing GameData's AdEnabled flag.
 */
using Android.App;
using Android.Content;
using Cocos2D;
using Xamarin.InAppBilling;

namespace Alien
{
    /// <summary>
    /// Talks to the billing service for the activity it was last connected from; a bought
    /// "remove_ad" turns the ads off for good.
    /// </summary>
    public class IabHelper
    {
        private const int PurchaseRequestCode = 1001;
        private const string RemoveAdSku = "remove_ad";

        private static IabHelper instance;

        /// <summary>
        /// Built on the first read, and every later read returns that same object.
        /// </summary>
        public static IabHelper Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new IabHelper();
                }

                return instance;
            }
        }

        private BillingConnection Connection
        {
            get;
            set;
        }

        private Activity Activity
        {
            get;
            set;
        }

        private IabHelper()
        {
            Connection = new BillingConnection();
        }

        public void Connect(Activity activity)
        {
            // Purchase opens the store from this activity, so its results must be the ones passed
            // to HandleActivityResult.
            Activity = activity;
            Connection.Connect();
        }

        public void Disconnect()
        {
            Connection.Disconnect();
        }

        public void Purchase(string sku)
        {
            if (!Connection.IsConnected)
            {
                CCLog.Log("Billing service not connected");
                return;
            }

            Connection.RequestPurchase(Activity, sku, PurchaseRequestCode);
        }

        public void HandleActivityResult(int requestCode, Result resultCode, Intent data)
        {
            if (requestCode != PurchaseRequestCode)
            {
                return;
            }

            string sku = BillingConnection.GetPurchasedProduct(resultCode, data);
            // Null means nothing was bought, so nothing changes.
            if (sku == null)
            {
                CCLog.Log("Purchase not completed");
                return;
            }

            OnPurchased(sku);
        }

        private void OnPurchased(string sku)
        {
            if (sku == RemoveAdSku && GameData.SharedData.AdEnabled)
            {
                GameData.SharedData.AdEnabled = false;
            }
        }
    }
}
