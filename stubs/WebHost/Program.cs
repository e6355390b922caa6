// Stand-in for xsp4 (Debian's mono-xsp4 4.2, which stops at its start under Mono 6.8): serves an
// ASP.NET site folder on 127.0.0.1 over HTTP with Mono's own ASP.NET runtime (System.Web's
// ApplicationHost and HttpRuntime), as xsp4 does; no HTTPS. Its command line is xsp4's:
//   mono WebHost.exe --root <site folder> --port <port> [--address 127.0.0.1]
// It copies itself into the site's bin folder, where ASP.NET looks for the host class.
using System;
using System.IO;
using System.Threading;
using System.Web.Hosting;

namespace WebHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var root = ".";
            var port = 8080;
            var address = "127.0.0.1";
            for (var i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--root": root = args[i + 1]; break;
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--address": address = args[i + 1]; break;
                    default:
                        Console.Error.WriteLine("Usage: WebHost.exe --root <site folder> --port <port> [--address 127.0.0.1]");
                        return 2;
                }
            }

            // Relative paths of the site's settings (files in App_Data) are taken from its folder.
            root = Path.GetFullPath(root);
            Directory.SetCurrentDirectory(root);
            var self = typeof(SiteHost).Assembly.Location;
            var bin = Path.Combine(root, "bin");
            Directory.CreateDirectory(bin);
            File.Copy(self, Path.Combine(bin, Path.GetFileName(self)), true);

            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", root);
            var prefix = $"http://{address}:{port}/";
            host.Start(prefix);
            Console.WriteLine("Listening on {0}, serving {1}", prefix, root);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
