// Stand-in for Limilabs.Client.SMTP.Smtp and its result types, Limilabs.Client's certificate check
// and Limilabs.Client.Authentication (commercial library, not served): an SMTP client handed on to
// MailKit. Connect is a plain connection, ConnectSSL an implicit TLS one, StartTLS upgrades with the
// STARTTLS command; the logins use the SASL mechanism named; SendMessage sends a built message and
// reports the server's responses and whether recipients were refused.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Text;
using Limilabs.Client.Authentication;
using Limilabs.Mail;
using MailKit;
using MailKit.Net.Smtp;
using MailKit.Security;
using MimeKit;

namespace Limilabs.Client
{
    public class ServerCertificateValidateEventArgs : EventArgs
    {
        internal ServerCertificateValidateEventArgs(SslPolicyErrors errors)
        {
            SslPolicyErrors = errors;
            IsValid = errors == SslPolicyErrors.None;
        }

        public SslPolicyErrors SslPolicyErrors { get; }
        public bool IsValid { get; set; }
    }
}

namespace Limilabs.Client.Authentication
{
    public enum SSPIMechanism
    {
        NTLM
    }
}

namespace Limilabs.Client.SMTP
{
    public enum SendMessageStatus
    {
        Success,
        PartialSuccess,
        Failure
    }

    /// <summary>One response line of the server, e.g. "250 OK".</summary>
    public class SmtpResponse
    {
        internal SmtpResponse(string line) { Line = line; }
        public string Line { get; }
        public override string ToString() => Line;
    }

    public interface ISendMessageResult
    {
        SendMessageStatus Status { get; }
        List<SmtpResponse> AllResponses { get; }
    }

    public class SmtpResponseException : Exception
    {
        public SmtpResponseException(string message, Exception inner) : base(message, inner) { }
    }

    public class Smtp
    {
        private readonly ResponseLog _log = new ResponseLog();
        private readonly Client _client;
        private string _host;
        private int _port;

        public event EventHandler<ServerCertificateValidateEventArgs> ServerCertificateValidate;

        public Smtp()
        {
            _client = new Client(_log);
            _client.ServerCertificateValidationCallback = (sender, certificate, chain, errors) =>
            {
                var e = new ServerCertificateValidateEventArgs(errors);
                ServerCertificateValidate?.Invoke(this, e);
                return e.IsValid;
            };
        }

        public void Connect(string host, int port) => Open(host, port, SecureSocketOptions.None);
        public void ConnectSSL(string host, int port) => Open(host, port, SecureSocketOptions.SslOnConnect);

        /// <summary>Upgrades the plain connection: MailKit issues STARTTLS when it connects, so it connects anew.</summary>
        public void StartTLS()
        {
            _client.Disconnect(true);
            Open(_host, _port, SecureSocketOptions.StartTls);
        }

        /// <summary>Logs in with the strongest mechanism the server offers; a server that offers none needs no login.</summary>
        public void UseBestLogin(string user, string password)
        {
            if (_client.AuthenticationMechanisms.Count > 0)
                Run(() => _client.Authenticate(new NetworkCredential(user, password)));
        }

        public void Login(string user, string password) => Run(() => _client.Authenticate(new SaslMechanismLogin(user, password)));
        public void LoginPLAIN(string user, string password) => Run(() => _client.Authenticate(new SaslMechanismPlain(user, password)));
        public void LoginCRAM(string user, string password) => Run(() => _client.Authenticate(new SaslMechanismCramMd5(user, password)));

        /// <summary>NTLM with a "domain/user" name.</summary>
        public void LoginSSPI(SSPIMechanism mechanism, string user, string password)
        {
            var parts = user.Split('/', '\\');
            var credential = parts.Length == 2 ? new NetworkCredential(parts[1], password, parts[0]) : new NetworkCredential(user, password);
            Run(() => _client.Authenticate(new SaslMechanismNtlm(credential)));
        }

        public ISendMessageResult SendMessage(IMail mail)
        {
            _log.Responses.Clear();
            _client.Rejected.Clear();
            var message = ((MimeMail)mail).Message;
            Run(() => _client.Send(message));
            int recipients = message.To.Count + message.Cc.Count + message.Bcc.Count;
            return new SendMessageResult
            {
                Status = _client.Rejected.Count == 0 ? SendMessageStatus.Success
                    : _client.Rejected.Count < recipients ? SendMessageStatus.PartialSuccess : SendMessageStatus.Failure,
                AllResponses = _log.Responses.Select(r => new SmtpResponse(r)).ToList()
            };
        }

        public void Close()
        {
            if (_client.IsConnected)
                _client.Disconnect(true);
        }

        private void Open(string host, int port, SecureSocketOptions options)
        {
            _host = host;
            _port = port;
            Run(() => _client.Connect(host, port, options));
        }

        // The server's refusals come as SmtpResponseException, as from the library.
        private static void Run(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex) when (ex is SmtpCommandException || ex is SmtpProtocolException || ex is AuthenticationException)
            {
                throw new SmtpResponseException(ex.Message, ex);
            }
        }

        private sealed class SendMessageResult : ISendMessageResult
        {
            public SendMessageStatus Status { get; set; }
            public List<SmtpResponse> AllResponses { get; set; }
        }

        // A refused recipient is noted instead of failing the message, so the result tells a partial success.
        private sealed class Client : SmtpClient
        {
            public Client(IProtocolLogger logger) : base(logger) { }
            public List<string> Rejected { get; } = new List<string>();
            protected override void OnRecipientNotAccepted(MimeMessage message, MailboxAddress mailbox, MailKit.Net.Smtp.SmtpResponse response) =>
                Rejected.Add(mailbox.Address);
        }

        // Keeps the server's response lines; with Log.Enabled it traces the whole dialogue.
        private sealed class ResponseLog : IProtocolLogger
        {
            public List<string> Responses { get; } = new List<string>();
            public IAuthenticationSecretDetector AuthenticationSecretDetector { get; set; }
            public void LogConnect(Uri uri) { if (Log.Enabled) System.Diagnostics.Trace.WriteLine("Connect " + uri); }
            public void LogClient(byte[] buffer, int offset, int count) { if (Log.Enabled) System.Diagnostics.Trace.Write("C: " + Encoding.ASCII.GetString(buffer, offset, count)); }
            public void LogServer(byte[] buffer, int offset, int count)
            {
                var text = Encoding.ASCII.GetString(buffer, offset, count);
                if (Log.Enabled) System.Diagnostics.Trace.Write("S: " + text);
                Responses.AddRange(text.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries));
            }
            public void Dispose() { }
        }
    }
}
