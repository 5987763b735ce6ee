// Stands in for uhttpsharp's handlers (basic authentication, compression, files, errors) and its JSON
// response provider.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using uhttpsharp.Headers;

namespace uhttpsharp.Handlers
{
    public class BasicAuthenticationHandler : IHttpRequestHandler
    {
        private readonly string _realm, _expected;
        public BasicAuthenticationHandler(string realm, string username, string password)
        {
            _realm = realm;
            _expected = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(username + ":" + password));
        }
        public Task Handle(IHttpContext context, Func<Task> next)
        {
            string auth;
            if (context.Request.Headers.TryGetByName("Authorization", out auth) && auth == _expected) return next();
            var r = new HttpResponse(HttpResponseCode.Unauthorized, "Unauthorized", false);
            ((HttpHeaders)r.Headers).Set("WWW-Authenticate", "Basic realm=\"" + _realm + "\"");
            context.Response = r;
            return Task.FromResult(0);
        }
    }

    public class FileHandler : IHttpRequestHandler
    {
        public static string HttpRootDirectory { get; set; }
        public static string DefaultMimeType { get; set; } = "text/plain";

        public async Task Handle(IHttpContext context, Func<Task> next)
        {
            var rel = string.Join(Path.DirectorySeparatorChar.ToString(), context.Request.RequestParameters);
            var root = Path.GetFullPath(HttpRootDirectory ?? ".");
            var path = Path.GetFullPath(Path.Combine(root, rel));
            if (Directory.Exists(path)) path = Path.Combine(path, "index.html");
            if (!path.StartsWith(root) || !File.Exists(path)) { await next().ConfigureAwait(false); return; }
            var ext = Path.GetExtension(path).ToLowerInvariant();
            var type = ext == ".html" || ext == ".htm" ? "text/html" : ext == ".js" ? "application/javascript" : ext == ".css" ? "text/css" : ext == ".json" ? "application/json" : DefaultMimeType;
            context.Response = new HttpResponse(HttpResponseCode.Ok, type, new MemoryStream(File.ReadAllBytes(path)), context.Request.Headers.KeepAliveConnection());
        }
    }

    public class ErrorHandler : IHttpRequestHandler
    {
        public Task Handle(IHttpContext context, Func<Task> next)
        {
            context.Response = new HttpResponse(HttpResponseCode.NotFound, "Not found.", context.Request.Headers.KeepAliveConnection());
            return Task.FromResult(0);
        }
    }

    // Turns an exception of a later handler into a 500 response carrying its message.
    public class WebExceptionHandler : IHttpRequestHandler
    {
        public async Task Handle(IHttpContext context, Func<Task> next)
        {
            try { await next().ConfigureAwait(false); }
            catch (Exception e) { context.Response = new HttpResponse(HttpResponseCode.InternalServerError, "Error while handling your request. " + e.Message, false); }
        }
    }

    public class JsonResponseProvider
    {
        public static readonly JsonResponseProvider Default = new JsonResponseProvider();
        public Task<IHttpResponse> Provide(object value, HttpResponseCode code = HttpResponseCode.Ok)
        {
            var json = Newtonsoft.Json.JsonConvert.SerializeObject(value);
            return Task.FromResult<IHttpResponse>(new HttpResponse(code, "application/json; charset=utf-8", new MemoryStream(Encoding.UTF8.GetBytes(json)), true));
        }
    }
}

namespace uhttpsharp.Handlers.Compression
{
    public abstract class ICompressor
    {
        public abstract string Name { get; }
        public abstract Stream Compress(Stream input);
    }

    public class GZipCompressor : ICompressor
    {
        public static readonly ICompressor Default = new GZipCompressor();
        public override string Name => "gzip";
        public override Stream Compress(Stream input) => Pack(input, s => new GZipStream(s, CompressionMode.Compress, true));
        internal static Stream Pack(Stream input, Func<Stream, Stream> wrap)
        {
            var ms = new MemoryStream();
            input.Position = 0;
            using (var z = wrap(ms)) input.CopyTo(z);
            ms.Position = 0;
            return ms;
        }
    }

    public class DeflateCompressor : ICompressor
    {
        public static readonly ICompressor Default = new DeflateCompressor();
        public override string Name => "deflate";
        public override Stream Compress(Stream input) => GZipCompressor.Pack(input, s => new DeflateStream(s, CompressionMode.Compress, true));
    }

    // Compresses the response of the later handlers with the first encoding the client accepts.
    public class CompressionHandler : IHttpRequestHandler
    {
        private readonly ICompressor[] _compressors;
        public CompressionHandler(params ICompressor[] compressors) { _compressors = compressors; }
        public async Task Handle(IHttpContext context, Func<Task> next)
        {
            await next().ConfigureAwait(false);
            string accept;
            if (context.Response is HttpResponse r && r.Body != null && context.Request.Headers.TryGetByName("Accept-Encoding", out accept))
            {
                var c = _compressors.FirstOrDefault(x => accept.Contains(x.Name));
                if (c != null) { r.Body = c.Compress(r.Body); ((HttpHeaders)r.Headers).Set("Content-Encoding", c.Name); }
            }
        }
    }
}
