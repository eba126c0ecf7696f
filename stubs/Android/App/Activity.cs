// Stand-in for Xamarin.Android's Activity: lifecycle and back stack on this machine, no device.
using Android.Content;
using Android.OS;
using Android.Views;

namespace Android.App
{
    public class Activity : Context
    {
        internal ActivityState State { get; set; }
        internal bool Finishing { get; set; }
        internal Intent LaunchIntent { get; set; }
        internal Activity Caller { get; set; }
        internal int RequestCode { get; set; } = -1;
        internal Result ResultCode { get; set; } = Result.Canceled;
        internal Intent ResultData { get; set; }

        /// <summary>
        /// The lifecycle bases do nothing here. Android's Activity throws SuperNotCalledException
        /// when an override skips calling them.
        /// </summary>
        protected internal virtual void OnCreate(Bundle savedInstanceState)
        {
        }

        protected internal virtual void OnStart()
        {
        }

        protected internal virtual void OnResume()
        {
        }

        protected internal virtual void OnPause()
        {
        }

        protected internal virtual void OnStop()
        {
        }

        protected internal virtual void OnDestroy()
        {
        }

        protected internal virtual void OnActivityResult(int requestCode, Result resultCode, Intent data)
        {
        }

        public virtual void OnLowMemory()
        {
        }

        public virtual void OnBackPressed()
        {
            Finish();
        }

        public void SetContentView(int layoutResID)
        {
        }

        /// <summary>
        /// Nothing is displayed, because both overloads ignore their argument. Android sets the
        /// layout or view as the content.
        /// </summary>
        public void SetContentView(View view)
        {
        }

        public void OverridePendingTransition(int enterAnim, int exitAnim)
        {
        }

        public void StartActivity(Intent intent)
        {
            ActivityStack.Start(intent, this, -1);
        }

        public void StartActivityForResult(Intent intent, int requestCode)
        {
            ActivityStack.Start(intent, this, requestCode);
        }

        public void SetResult(Result resultCode)
        {
            SetResult(resultCode, null);
        }

        public void SetResult(Result resultCode, Intent data)
        {
            ResultCode = resultCode;
            ResultData = data;
        }

        public void Finish()
        {
            Finishing = true;
            ActivityStack.Post(() => ActivityStack.FinishNow(this));
        }
    }

    internal enum ActivityState
    {
        New,
        Created,
        Started,
        Resumed,
        Paused,
        Stopped,
        Destroyed
    }
}
