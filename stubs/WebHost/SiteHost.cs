// Part of the xsp4 stand-in: lives in the site's ASP.NET application domain, takes the requests of
// an HttpListener and hands each to the ASP.NET runtime, which gives each request the synchronization
// context of RequestSynchronizationModule and takes a radio group that posts nothing (RadioGroupModule),
// as IIS's ASP.NET does.
using System;
using System.Net;
using System.Threading;
using System.Web;

namespace WebHost
{
    public class SiteHost : MarshalByRefObject
    {
        private HttpListener _listener;

        public void Start(string prefix)
        {
            HttpApplication.RegisterModule(typeof(RequestSynchronizationModule));
            HttpApplication.RegisterModule(typeof(RadioGroupModule));
            _listener = new HttpListener();
            _listener.Prefixes.Add(prefix);
            _listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public override object InitializeLifetimeService() => null;

        private void Listen()
        {
            while (_listener.IsListening)
            {
                var context = _listener.GetContext();
                // A thread of its own: a thread abort that the site's code caught and Mono kept pending (Response.Redirect
                // under On Error Resume Next) ends with its request instead of breaking the next one.
                new Thread(() => HttpRuntime.ProcessRequest(new ListenerWorkerRequest(context))) { IsBackground = true }.Start();
            }
        }
    }
}
