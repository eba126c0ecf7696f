// Stand-in for Xamarin.Android's ConnectivityManager: the device's network, on unless a test turns it off.
namespace Android.Net
{
    public class ConnectivityManager
    {
        /// <summary>Host side: whether the device has a network (Android reports none as a null ActiveNetworkInfo).</summary>
        public static bool NetworkConnected { get; set; } = true;

        public NetworkInfo ActiveNetworkInfo
        {
            get { return NetworkConnected ? new NetworkInfo() : null; }
        }
    }

    public class NetworkInfo
    {
        internal NetworkInfo()
        {
        }

        public bool IsAvailable
        {
            get { return ConnectivityManager.NetworkConnected; }
        }
    }
}
