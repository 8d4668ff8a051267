// Stand-in for Rebex.Net.Ftp (an FTP and FTP-over-TLS client): the members the suite calls, handing
// the work to FluentFTP. The session is opened at Login, when the credentials are known.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using FluentFTP;
using FluentFTP.Exceptions;
using FluentFTP.Proxy.SyncProxy;

namespace Rebex.Net
{
    public class Ftp : IDisposable
    {
        private FtpClient m_Client;
        private FtpState m_State = FtpState.Disconnected;
        private string m_Host;
        private int m_Port;
        private TlsParameters m_Tls;
        private FtpSecurity m_Security;
        private Stream m_Transfer;

        public event FtpTransferProgressEventHandler TransferProgress;
        public event FtpCommandSentEventHandler CommandSent;
        public event FtpResponseReadEventHandler ResponseRead;
        public event FtpStateChangedEventHandler StateChanged;
        public event FtpTlsDebugEventHandler TlsDebug;

        public FtpProxy Proxy { get; set; }
        public bool Passive { get; set; } = true;
        public TlsDebugLevel TlsDebugLevel { get; set; }
        public FtpExtensions EnabledExtensions { get; set; } = FtpExtensions.All;
        public FtpState State { get { return m_State; } }

        private void SetState(FtpState state)
        {
            FtpState old = m_State;
            m_State = state;
            if (old != state && StateChanged != null) StateChanged(this, new FtpStateChangedEventArgs { OldState = old, NewState = state });
        }

        /// <summary>Takes the server, port and TLS settings; the session opens at Login.</summary>
        public void Connect(string serverName, int serverPort, TlsParameters parameters, FtpSecurity security)
        {
            // No network traffic happens here. Rebex's Connect opens the control connection and
            // reads the server greeting, so there a wrong host, port or TLS setting fails at
            // Connect; here it surfaces only at Login.
            if (m_State != FtpState.Disconnected) throw new InvalidOperationException("Already connected.");
            m_Host = serverName;
            m_Port = serverPort;
            m_Tls = parameters ?? new TlsParameters();
            m_Security = security;
            SetState(FtpState.Ready);
        }

        public void Login(string userName, string password)
        {
            if (m_State != FtpState.Ready) throw new InvalidOperationException("Not connected.");
            var config = new FtpConfig
            {
                DataConnectionType = Passive ? FtpDataConnectionType.AutoPassive : FtpDataConnectionType.AutoActive,
                EncryptionMode = m_Security == FtpSecurity.Explicit ? FtpEncryptionMode.Explicit
                               : m_Security == FtpSecurity.Implicit ? FtpEncryptionMode.Implicit : FtpEncryptionMode.None,
                SslProtocols = m_Tls.Protocols,
            };
            m_Client = NewClient(new NetworkCredential(userName, password), config);
            m_Client.LegacyLogger = Log;
            m_Client.ValidateCertificate += (c, e) => e.Accept = m_Tls.Accept(e.Certificate, e.PolicyErrors, m_Host);
            Run(() => m_Client.Connect());
            SetState(FtpState.LoggedIn);
        }

        private FtpClient NewClient(NetworkCredential credentials, FtpConfig config)
        {
            if (Proxy == null || Proxy.ProxyType == FtpProxyType.None)
                return new FtpClient(m_Host, credentials, m_Port, config);
            var profile = new FtpProxyProfile
            {
                ProxyHost = Proxy.Host, ProxyPort = Proxy.Port, FtpHost = m_Host, FtpPort = m_Port, FtpCredentials = credentials,
                ProxyCredentials = string.IsNullOrEmpty(Proxy.UserName) ? null : new NetworkCredential(Proxy.UserName, Proxy.Password),
            };
            FtpClient client;
            switch (Proxy.ProxyType)
            {
                case FtpProxyType.Socks4: client = new FtpClientSocks4Proxy(profile); break;
                case FtpProxyType.Socks4a: client = new FtpClientSocks4aProxy(profile); break;
                case FtpProxyType.Socks5: client = new FtpClientSocks5Proxy(profile); break;
                default: client = new FtpClientHttp11Proxy(profile); break;
            }
            client.Config = config;
            return client;
        }

        /// <summary>Hands FluentFTP's trace of commands and replies on as CommandSent and ResponseRead.</summary>
        private void Log(FtpTraceLevel level, string message)
        {
            if (message.StartsWith("Command:", StringComparison.Ordinal))
            {
                if (CommandSent != null) CommandSent(this, new FtpCommandSentEventArgs { Command = message.Substring(8).Trim() });
            }
            else if (message.StartsWith("Response:", StringComparison.Ordinal))
            {
                if (ResponseRead != null) ResponseRead(this, new FtpResponseReadEventArgs { Response = Regex.Replace(message.Substring(9).Trim(), @" \[[^\]]*ms\]$", "") });
            }
            else if (TlsDebugLevel == TlsDebugLevel.Verbose && TlsDebug != null && m_Security != FtpSecurity.Unsecure &&
                     (message.IndexOf("TLS", StringComparison.OrdinalIgnoreCase) >= 0 || message.IndexOf("SSL", StringComparison.OrdinalIgnoreCase) >= 0))
            {
                TlsDebug(this, new FtpTlsDebugEventArgs { Source = "Client", Group = level.ToString(), Type = message.Trim() });
            }
        }

        /// <summary>Runs a FluentFTP call; a refused command becomes an FtpException with the server's reply code.</summary>
        private T Run<T>(Func<T> call)
        {
            if (m_State == FtpState.Disposed) throw new ObjectDisposedException("Ftp");
            // Only a command the server refuses is turned into an FtpException. Socket, TLS and
            // timeout failures leave as FluentFTP's or .NET's own exceptions, whereas Rebex
            // reports those as FtpException too.
            try { return call(); }
            catch (FtpCommandException ex) { throw new FtpException(ex.Message, new FtpResponse(Code(ex.CompletionCode), ex.Message), ex); }
        }

        private static int Code(string code)
        {
            int n;
            return int.TryParse(code, out n) ? n : 0;
        }

        private void Run(Action call) { Run(() => { call(); return 0; }); }

        private FtpClient LoggedIn
        {
            get
            {
                if (m_State != FtpState.LoggedIn) throw new InvalidOperationException("Not logged in.");
                return m_Client;
            }
        }

        private void Command(string command)
        {
            FtpReply reply = Run(() => LoggedIn.Execute(command));
            if (!reply.Success) throw new FtpException(reply.ErrorMessage, new FtpResponse(Code(reply.Code), reply.Message), null);
        }

        /// <summary>Creates one folder (MKD); an existing folder is refused by the server.</summary>
        public void CreateDirectory(string remotePath) { Command("MKD " + remotePath); }

        public void RemoveDirectory(string remotePath) { Command("RMD " + remotePath); }

        public void DeleteFile(string remotePath) { Run(() => LoggedIn.DeleteFile(remotePath)); }

        public void Rename(string fromPath, string toPath) { Run(() => LoggedIn.Rename(fromPath, toPath)); }

        public bool FileExists(string remotePath) { return Run(() => LoggedIn.FileExists(remotePath)); }

        public bool DirectoryExists(string remotePath) { return Run(() => LoggedIn.DirectoryExists(remotePath)); }

        /// <summary>The names of the entries of a folder.</summary>
        public string[] GetNameList(string remotePath)
        {
            return Run(() => LoggedIn.GetNameListing(remotePath)).Select(n => n.Substring(n.LastIndexOf('/') + 1)).ToArray();
        }

        public Stream GetUploadStream(string remotePath)
        {
            return Transfer(Run(() => LoggedIn.OpenWrite(remotePath, FtpDataType.Binary, false)));
        }

        public Stream GetDownloadStream(string remotePath)
        {
            return Transfer(Run(() => LoggedIn.OpenRead(remotePath, FtpDataType.Binary, 0L, false)));
        }

        private Stream Transfer(Stream data)
        {
            m_Transfer = new TransferStream(data, (total, since, finished) =>
            {
                if (!finished && TransferProgress != null)
                    TransferProgress(this, new FtpTransferProgressEventArgs { BytesTransferred = total, BytesSinceLastEvent = since });
            }, () => m_Transfer = null);
            return m_Transfer;
        }

        /// <summary>The extensions the server offers that this client can use: Checksum when it computes CRC32.</summary>
        public FtpExtensions SupportedExtensions
        {
            get
            {
                FtpClient c = LoggedIn;
                bool crc = (c.HashAlgorithms & FtpHashAlgorithm.CRC) != 0 || c.HasFeature(FtpCapability.XCRC);
                return crc ? FtpExtensions.Checksum : FtpExtensions.None;
            }
        }

        /// <summary>The server's CRC32 of the file, as a decimal Int32 (the form callers parse).</summary>
        public string GetRemoteChecksum(FtpChecksumType type, string remotePath)
        {
            if ((EnabledExtensions & FtpExtensions.Checksum) == 0) throw new InvalidOperationException("The Checksum extension is not enabled.");
            FtpHash hash = Run(() => LoggedIn.GetChecksum(remotePath, FtpHashAlgorithm.CRC));
            return unchecked((int)Convert.ToUInt32(hash.Value, 16)).ToString();
        }

        /// <summary>Stops the running transfer by closing its data connection.</summary>
        public void Abort()
        {
            Stream s = m_Transfer;
            if (s != null) s.Dispose();
        }

        public void Disconnect()
        {
            if (m_Client != null)
            {
                try { m_Client.Disconnect(); }
                finally { m_Client.Dispose(); m_Client = null; }
            }
            if (m_State != FtpState.Disposed) SetState(FtpState.Disconnected);
        }

        public void Dispose()
        {
            if (m_State == FtpState.Disposed) return;
            if (m_Client != null) { m_Client.Dispose(); m_Client = null; }
            SetState(FtpState.Disposed);
        }
    }
}
