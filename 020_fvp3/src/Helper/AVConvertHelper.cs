/*
 * Each choice pairs an output extension with the ffmpeg codec arguments for it. The getters hand
 * out the stored lists themselves, so a caller that edits a list changes the choices for every
 * later caller. The default indexes count into those lists, so reordering a list changes which
 * choice is the default.
 */
using System.Collections.Generic;

namespace fvp3.Helper
{
    /// <summary>The audio and video conversion choices offered by batch conversion (ffmpeg arguments).</summary>
    public static class AVConvertHelper
    {
        private static readonly List<KeyValuePair<string, string>> audio = new List<KeyValuePair<string, string>>
        {
            new KeyValuePair<string, string>("aac", "-c:a aac -b:a 192k"),
            new KeyValuePair<string, string>("flac", "-c:a flac"),
            new KeyValuePair<string, string>("mp3", "-c:a libmp3lame -q:a 2"),
            new KeyValuePair<string, string>("ogg", "-c:a libvorbis -q:a 5"),
            new KeyValuePair<string, string>("wav", "-c:a pcm_s16le"),
        };

        private static readonly List<KeyValuePair<string, string>> video = new List<KeyValuePair<string, string>>
        {
            new KeyValuePair<string, string>("mp4", "-c:v libx264 -crf 23 -c:a aac"),
            new KeyValuePair<string, string>("webm", "-c:v libvpx-vp9 -crf 32 -b:v 0 -c:a libopus"),
            new KeyValuePair<string, string>("avi", "-c:v mpeg4 -q:v 5 -c:a libmp3lame"),
        };

        public static List<KeyValuePair<string, string>> GetAudioConvertOptions() { return audio; }

        public static List<KeyValuePair<string, string>> GetVideoConvertOptions() { return video; }

        /// <summary>
        /// Index 2 of the audio list is mp3.
        /// </summary>
        public static int GetDefaultAudioOptionIndex() { return 2; }

        /// <summary>
        /// Index 0 of the video list is mp4.
        /// </summary>
        public static int GetDefaultVideoOptionIndex() { return 0; }
    }
}
