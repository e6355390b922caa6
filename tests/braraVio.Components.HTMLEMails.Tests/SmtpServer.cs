/*
 * Starts a Python SMTP script as a child process for one test and exposes the messages it saved as
 * EML files in a private temporary folder; Dispose kills the process and deletes the folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using MimeKit;

/// <summary>Debian's aiosmtpd on a free port of 127.0.0.1 (Data/smtp_server.py), with the messages it received.</summary>
public sealed class SmtpServer : IDisposable
{
    private readonly Process _process;
    private readonly string _folder = Path.Combine(Path.GetTempPath(), "osfm-smtp-" + Guid.NewGuid().ToString("N"));

    public SmtpServer(string user = null, string password = null)
    {
        // Binding port 0 lets the system pick a free loopback port; the listener is stopped so the
        // script can bind the same number.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        Port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        var script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "smtp_server.py");
        _process = Process.Start(new ProcessStartInfo("/usr/bin/python3", $"\"{script}\" {Port} \"{_folder}\" {user} {password}")
        { RedirectStandardOutput = true, UseShellExecute = false });
        // Blocks until the script's first output line, and only a line starting with "listening"
        // counts as ready.
        if (_process.StandardOutput.ReadLine()?.StartsWith("listening") != true)
            throw new InvalidOperationException("The SMTP server did not start.");
    }

    public int Port { get; }

    public MimeMessage[] Received => Directory.Exists(_folder)
        ? Directory.GetFiles(_folder, "*.eml").OrderBy(f => f).Select(f => MimeMessage.Load(f)).ToArray()
        : new MimeMessage[0];

    public void Dispose()
    {
        _process.Kill();
        _process.WaitForExit();
        if (Directory.Exists(_folder)) Directory.Delete(_folder, true);
    }
}
