// Part of the xsp4 stand-in: what IIS's ASP.NET gives each request and Mono's System.Web lacks (it has no
// AspNetSynchronizationContext): a synchronization context whose continuations run with the request's
// HttpContext.Current, so that code after an `await` (MVC's result filters, the action's own lines) still
// finds its request. SiteHost registers the module before the site starts.
using System;
using System.Threading;
using System.Web;

namespace WebHost
{
    public class RequestSynchronizationModule : IHttpModule
    {
        public void Init(HttpApplication application)
        {
            application.PreRequestHandlerExecute += (sender, e) =>
                SynchronizationContext.SetSynchronizationContext(new RequestSynchronizationContext(((HttpApplication)sender).Context));
        }

        public void Dispose()
        {
        }
    }

    public class RequestSynchronizationContext : SynchronizationContext
    {
        private readonly HttpContext _request;

        public RequestSynchronizationContext(HttpContext request)
        {
            _request = request;
        }

        public override SynchronizationContext CreateCopy() => new RequestSynchronizationContext(_request);

        public override void Post(SendOrPostCallback d, object state) => ThreadPool.QueueUserWorkItem(_ => Send(d, state));

        /// <summary>
        /// Runs the continuation on this thread as a part of the request: with its HttpContext.Current and
        /// this context (for the awaits that follow), one continuation of the request at a time.
        /// </summary>
        public override void Send(SendOrPostCallback d, object state)
        {
            var context = Current;
            var current = HttpContext.Current;
            lock (this)
            {
                try
                {
                    SetSynchronizationContext(this);
                    HttpContext.Current = _request;
                    d(state);
                }
                finally
                {
                    HttpContext.Current = current;
                    SetSynchronizationContext(context);
                }
            }
        }
    }
}
