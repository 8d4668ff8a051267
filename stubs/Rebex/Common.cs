// Stand-in for the Rebex FTP/SFTP libraries (Rebex.Net): the settings, states, events and the
// transfer stream shared by Ftp and Sftp. Only the members the suite calls.
using System;
using System.IO;

namespace Rebex.Net
{
    public enum FtpState { Disconnected, Ready, LoggedIn, Disposed }

    public enum SftpState { Disconnected, Connecting, Connected, SubsystemActive, Disposed }

    /// <summary>Plain FTP, or FTP over TLS (explicit AUTH TLS, or implicit). None is plain FTP.</summary>
    public enum FtpSecurity { Unsecure = 0, None = 0, Explicit = 1, Implicit = 2 }

    /// <summary>Proxy kinds; 1 to 3 are SOCKS.</summary>
    public enum FtpProxyType { None = 0, Socks4 = 1, Socks4a = 2, Socks5 = 3, HttpConnect = 4 }

    [Flags]
    public enum FtpExtensions { None = 0, Checksum = 0x40, All = 0x7FF }

    public enum FtpChecksumType { CRC32 }

    public class FtpProxy
    {
        public string Host { get; set; }
        public int Port { get; set; }
        public FtpProxyType ProxyType { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    /// <summary>The proxy of an SFTP connection.</summary>
    public class Proxy : FtpProxy { }

    public class FtpResponse
    {
        public FtpResponse(int code, string description) { Code = code; Description = description; }
        public int Code { get; private set; }
        public string Description { get; private set; }
    }

    public class FtpException : Exception
    {
        public FtpException(string message, FtpResponse response, Exception inner) : base(message, inner) { Response = response; }
        public FtpResponse Response { get; private set; }
    }

    public class SftpException : Exception
    {
        public SftpException(string message, Exception inner) : base(message, inner) { }
    }

    public class FtpTransferProgressEventArgs : EventArgs
    {
        public long BytesTransferred { get; internal set; }
        public long BytesSinceLastEvent { get; internal set; }
    }
    public class SftpTransferProgressEventArgs : FtpTransferProgressEventArgs
    {
        public bool Finished { get; internal set; }
    }
    public class FtpCommandSentEventArgs : EventArgs { public string Command { get; internal set; } }
    public class SftpCommandSentEventArgs : FtpCommandSentEventArgs { }
    public class FtpResponseReadEventArgs : EventArgs { public string Response { get; internal set; } }
    public class SftpResponseReadEventArgs : FtpResponseReadEventArgs { }
    public class FtpStateChangedEventArgs : EventArgs { public FtpState OldState { get; internal set; } public FtpState NewState { get; internal set; } }
    public class SftpStateChangedEventArgs : EventArgs { public SftpState OldState { get; internal set; } public SftpState NewState { get; internal set; } }
    public class FtpTlsDebugEventArgs : EventArgs { public string Source { get; internal set; } public string Group { get; internal set; } public string Type { get; internal set; } }

    public delegate void FtpTransferProgressEventHandler(object sender, FtpTransferProgressEventArgs e);
    public delegate void FtpCommandSentEventHandler(object sender, FtpCommandSentEventArgs e);
    public delegate void FtpResponseReadEventHandler(object sender, FtpResponseReadEventArgs e);
    public delegate void FtpStateChangedEventHandler(object sender, FtpStateChangedEventArgs e);
    public delegate void FtpTlsDebugEventHandler(object sender, FtpTlsDebugEventArgs e);
    public delegate void SftpTransferProgressEventHandler(object sender, SftpTransferProgressEventArgs e);
    public delegate void SftpCommandSentEventHandler(object sender, SftpCommandSentEventArgs e);
    public delegate void SftpResponseReadEventHandler(object sender, SftpResponseReadEventArgs e);
    public delegate void SftpStateChangedEventHandler(object sender, SftpStateChangedEventArgs e);

    /// <summary>
    /// A remote file's upload or download stream: counts the bytes for the progress events and runs
    /// the client's completion step when closed.
    /// </summary>
    internal sealed class TransferStream : Stream
    {
        private Stream m_Inner;
        private readonly Action<long, long, bool> m_Progress;
        private readonly Action m_Closed;
        private long m_Total;

        internal TransferStream(Stream inner, Action<long, long, bool> progress, Action closed)
        {
            m_Inner = inner; m_Progress = progress; m_Closed = closed;
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            int n = m_Inner.Read(buffer, offset, count);
            if (n > 0) { m_Total += n; m_Progress(m_Total, n, false); }
            return n;
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            m_Inner.Write(buffer, offset, count);
            m_Total += count;
            m_Progress(m_Total, count, false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && m_Inner != null)
            {
                Stream inner = m_Inner;
                m_Inner = null;
                try { inner.Dispose(); } finally { m_Closed(); }
                m_Progress(m_Total, 0, true);
            }
            base.Dispose(disposing);
        }

        public override bool CanRead { get { return m_Inner != null && m_Inner.CanRead; } }
        public override bool CanWrite { get { return m_Inner != null && m_Inner.CanWrite; } }
        public override bool CanSeek { get { return false; } }
        public override long Length { get { return m_Inner.Length; } }
        public override long Position { get { return m_Total; } set { throw new NotSupportedException(); } }
        public override void Flush() { m_Inner.Flush(); }
        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
        public override void SetLength(long value) { throw new NotSupportedException(); }
    }
}
