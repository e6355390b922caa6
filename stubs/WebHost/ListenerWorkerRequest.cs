// Part of the xsp4 stand-in: one HttpListener request as ASP.NET's HttpWorkerRequest (what xsp4's
// XSPWorkerRequest does for its own sockets).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;
using System.Web.Hosting;

namespace WebHost
{
    /// <summary>
    /// Adapts one HttpListener exchange to ASP.NET's HttpWorkerRequest: the getters read the
    /// listener's request, MapPath resolves virtual paths under the site folder without regard to
    /// case, the Send methods write status, headers and body into the listener's response, and
    /// EndOfRequest closes that response.
    /// </summary>
    public class ListenerWorkerRequest : HttpWorkerRequest
    {
        private readonly HttpListenerContext _context;
        private readonly HttpListenerRequest _request;
        private readonly HttpListenerResponse _response;

        public ListenerWorkerRequest(HttpListenerContext context)
        {
            _context = context;
            _request = context.Request;
            _response = context.Response;
        }

        public override string GetUriPath() => _request.Url.LocalPath;

        public override string GetQueryString() => _request.Url.Query.TrimStart('?');

        public override string GetRawUrl() => _request.RawUrl;

        public override string GetHttpVerbName() => _request.HttpMethod;

        public override string GetHttpVersion() => "HTTP/" + _request.ProtocolVersion;

        public override string GetRemoteAddress() => _request.RemoteEndPoint.Address.ToString();

        public override int GetRemotePort() => _request.RemoteEndPoint.Port;

        public override string GetLocalAddress() => _request.LocalEndPoint.Address.ToString();

        public override int GetLocalPort() => _request.LocalEndPoint.Port;

        public override string GetServerName() => _request.Url.Host;

        public override string GetAppPath() => HttpRuntime.AppDomainAppVirtualPath;

        public override string GetAppPathTranslated() => HttpRuntime.AppDomainAppPath;

        public override string GetFilePath() => GetUriPath();

        public override string GetFilePathTranslated() => MapPath(GetUriPath());

        public override string GetPathInfo() => string.Empty;

        /// <summary>
        /// The file of a virtual path; its names are matched regardless of case, as on the Windows
        /// file systems that the sites were written for (the views of "/mobile/adressen" are Adressen.cshtml);
        /// a folder's path ends in a separator, as on IIS (`MapPath("Library/Plugin/") + name`).
        /// </summary>
        public override string MapPath(string virtualPath)
        {
            var path = HttpRuntime.AppDomainAppPath;
            foreach (var name in virtualPath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var next = Path.Combine(path, name);
                if (!File.Exists(next) && !Directory.Exists(next) && Directory.Exists(path))
                    next = Directory.EnumerateFileSystemEntries(path).FirstOrDefault(e => string.Equals(Path.GetFileName(e), name, StringComparison.OrdinalIgnoreCase)) ?? next;
                path = next;
            }
            return virtualPath.EndsWith("/") ? path.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar : path;
        }

        public override string GetKnownRequestHeader(int index) => _request.Headers[GetKnownRequestHeaderName(index)];

        public override string GetUnknownRequestHeader(string name) => _request.Headers[name];

        public override string[][] GetUnknownRequestHeaders() =>
            _request.Headers.AllKeys.Where(k => GetKnownRequestHeaderIndex(k) < 0).Select(k => new[] { k, _request.Headers[k] }).ToArray();

        public override byte[] GetPreloadedEntityBody() => null;

        public override bool IsEntireEntityBodyIsPreloaded() => false;

        public override int ReadEntityBody(byte[] buffer, int size) => ReadEntityBody(buffer, 0, size);

        public override int ReadEntityBody(byte[] buffer, int offset, int size) => _request.InputStream.Read(buffer, offset, size);

        public override void SendStatus(int statusCode, string statusDescription)
        {
            _response.StatusCode = statusCode;
            _response.StatusDescription = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            switch (index)
            {
                case HeaderContentLength:
                    _response.ContentLength64 = long.Parse(value);
                    break;
                case HeaderTransferEncoding:
                case HeaderConnection:
                    break;
                case HeaderContentType when value.StartsWith("text/") && !value.Contains("charset="):
                    // Mono leaves out the charset that ASP.NET on IIS names (web.config's responseEncoding): a browser read the pages as windows-1252.
                    _response.Headers.Add("Content-Type", value + "; charset=" + HttpContext.Current.Response.Charset);
                    break;
                default:
                    _response.Headers.Add(GetKnownResponseHeaderName(index), value);
                    break;
            }
        }

        public override void SendUnknownResponseHeader(string name, string value) => _response.Headers.Add(name, value);

        public override void SendResponseFromMemory(byte[] data, int length) => _response.OutputStream.Write(data, 0, length);

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var file = File.OpenRead(filename))
            {
                file.Seek(offset, SeekOrigin.Begin);
                // A negative length sends the rest of the file from the offset; for example, a
                // 1000-byte file with offset 200 and length -1 gets an 800-byte buffer.
                var buffer = new byte[length < 0 ? file.Length - offset : length];
                var read = file.Read(buffer, 0, buffer.Length);
                _response.OutputStream.Write(buffer, 0, read);
            }
        }

        public override void SendResponseFromFile(IntPtr handle, long offset, long length) => throw new NotSupportedException();

        public override void FlushResponse(bool finalFlush) => _response.OutputStream.Flush();

        public override void EndOfRequest()
        {
            try
            {
                _response.Close();
            }
            catch (HttpListenerException)
            {
                // The client went away.
            }
        }
    }
}
