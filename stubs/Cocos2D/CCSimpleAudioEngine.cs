// Stand-in for CocosDenshion's CCSimpleAudioEngine: no sound device, it only keeps the state of the music and effects.
using System.Collections.Generic;

namespace CocosDenshion
{
    public class CCSimpleAudioEngine
    {
        private static readonly CCSimpleAudioEngine shared = new CCSimpleAudioEngine();
        private readonly List<string> playedEffects = new List<string>();
        private int lastEffectId;

        private CCSimpleAudioEngine()
        {
            BackgroundMusicVolume = 1;
            EffectsVolume = 1;
        }

        public static CCSimpleAudioEngine SharedEngine
        {
            get { return shared; }
        }

        public float BackgroundMusicVolume { get; set; }

        public float EffectsVolume { get; set; }

        /// <summary>The music last played and not stopped, or null.</summary>
        public string BackgroundMusic { get; private set; }

        public bool IsBackgroundMusicPaused { get; private set; }

        public bool IsBackgroundMusicLooping { get; private set; }

        /// <summary>Every effect played, in order.</summary>
        public IReadOnlyList<string> PlayedEffects
        {
            get { return playedEffects; }
        }

        /// <summary>
        /// Empty here, whereas the engine loads the sound ahead of its first play.
        /// </summary>
        public void PreloadEffect(string path)
        {
        }

        public void UnloadEffect(string path)
        {
        }

        /// <summary>
        /// Plays nothing: it records the path and returns a count from 1 upward, whereas the engine
        /// plays the sound and returns its id.
        /// </summary>
        public int PlayEffect(string path)
        {
            lastEffectId++;
            playedEffects.Add(path);
            return lastEffectId;
        }

        /// <summary>
        /// Empty here, whereas the engine stops the effect playing under that id.
        /// </summary>
        public void StopEffect(int soundId)
        {
        }

        public void StopAllEffects()
        {
        }

        /// <summary>There is no length to know, so music plays until it is stopped, looping or not.</summary>
        public void PlayBackgroundMusic(string path, bool loop)
        {
            BackgroundMusic = path;
            IsBackgroundMusicLooping = loop;
            IsBackgroundMusicPaused = false;
        }

        public void StopBackgroundMusic()
        {
            BackgroundMusic = null;
            IsBackgroundMusicPaused = false;
        }

        public void PauseBackgroundMusic()
        {
            IsBackgroundMusicPaused = BackgroundMusic != null;
        }

        public void ResumeBackgroundMusic()
        {
            IsBackgroundMusicPaused = false;
        }

        public bool IsBackgroundMusicPlaying()
        {
            return BackgroundMusic != null && !IsBackgroundMusicPaused;
        }

        internal string Describe()
        {
            if (BackgroundMusic == null)
            {
                return "none";
            }
            return BackgroundMusic + (IsBackgroundMusicPaused ? " (paused)" : " (playing)") + (IsBackgroundMusicLooping ? " looping" : "");
        }
    }
}
