// Stand-in for MonoGame's ContentManager: only where the content lives; the engine stand-in reads the files itself.
namespace Microsoft.Xna.Framework.Content
{
    public class ContentManager
    {
        public string RootDirectory { get; set; }
    }
}
