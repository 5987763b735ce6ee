using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Text;

namespace AlreLor.InputOutput
{
    /// <summary>
    /// Opens input streams by name: local paths and file URIs, URIs whose scheme has a builder in
    /// StreamBuilders (http, https and ftp by default), and .gz files decompressed on the fly.
    /// </summary>
    public static class StreamFactory
    {
        public static Dictionary<string, Func<Uri, Stream>> StreamBuilders { get; } =
            new Dictionary<string, Func<Uri, Stream>>(StringComparer.OrdinalIgnoreCase)
            {
                ["http"] = OpenWebStream,
                ["https"] = OpenWebStream,
                ["ftp"] = OpenWebStream,
            };

        private static Stream OpenWebStream(Uri uri) => new WebClient().OpenRead(uri);

        /// <summary>Opens one stream; a missing file throws FileNotFoundException.</summary>
        public static Stream GetStream(string uri)
        {
            Stream s;
            Func<Uri, Stream> builder;
            if (Uri.TryCreate(uri, UriKind.Absolute, out Uri u) && !u.IsFile)
            {
                if (!StreamBuilders.TryGetValue(u.Scheme, out builder))
                    throw new NotSupportedException("No stream builder for the URI scheme '" + u.Scheme + "': " + uri);
                s = builder(u);
            }
            else
                s = File.OpenRead(uri.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? u.LocalPath : uri);
            if (uri.EndsWith(".gz", StringComparison.OrdinalIgnoreCase)) s = new GZipStream(s, CompressionMode.Decompress);
            return s;
        }

        /// <summary>Expands the names and wildcards in 'from' (see MultiFileTextReaderFactory) and opens each in turn.</summary>
        public static IEnumerable<Tuple<string, Stream>> GetStreams(string from, int recurse = -1)
        {
            foreach (string name in MultiFileTextReaderFactory.UnglobFilesRecurse(from, recurse))
                yield return new Tuple<string, Stream>(name, GetStream(name));
        }

        public static string ReadAllText(string uri)
        {
            using (var reader = new StreamReader(GetStream(uri), Encoding.UTF8, true))
                return reader.ReadToEnd();
        }
    }
}
