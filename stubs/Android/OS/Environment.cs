// Stand-in for Xamarin.Android's Environment: the device's shared storage is a folder in this machine's temp dir.
using System.IO;

namespace Android.OS
{
    public class Environment
    {
        public const string DirectoryDownloads = "Download";

        private static readonly string StorageRoot = Path.Combine(Path.GetTempPath(), "android-storage");

        public static Java.IO.File GetExternalStoragePublicDirectory(string type)
        {
            return new Java.IO.File(Path.Combine(StorageRoot, type));
        }
    }
}
