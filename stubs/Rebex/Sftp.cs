// Stand-in for Rebex.Net.Sftp (an SFTP client): the members the suite calls, handing the work to
// SSH.NET. The SSH session is opened at Login, when the credentials are known.
using System;
using System.IO;
using System.Linq;
using Renci.SshNet;
using Renci.SshNet.Common;

namespace Rebex.Net
{
    public class Sftp : IDisposable
    {
        private SftpClient m_Client;
        private SftpState m_State = SftpState.Disconnected;
        private string m_Host;
        private int m_Port;
        private Stream m_Transfer;

        public event SftpTransferProgressEventHandler TransferProgress;
        public event SftpCommandSentEventHandler CommandSent;
        public event SftpResponseReadEventHandler ResponseRead;
        public event SftpStateChangedEventHandler StateChanged;

        public Proxy Proxy { get; set; }
        public SftpState State { get { return m_State; } }

        private void SetState(SftpState state)
        {
            SftpState old = m_State;
            m_State = state;
            if (old != state && StateChanged != null) StateChanged(this, new SftpStateChangedEventArgs { OldState = old, NewState = state });
        }

        /// <summary>Takes the server and port; the SSH session opens at Login.</summary>
        public void Connect(string serverName, int serverPort)
        {
            if (m_State == SftpState.Disposed) throw new ObjectDisposedException("Sftp");
            // Rebex's Connect opens the connection to the server and fails there if the server
            // can't be reached. This stub only records the host and port, so an unreachable server
            // or a wrong port shows up as an SftpException from Login instead.
            m_Host = serverName;
            m_Port = serverPort;
            SetState(SftpState.Connecting);
        }

        public void Login(string userName, string password)
        {
            if (m_State != SftpState.Connecting) throw new InvalidOperationException("Not connected.");
            var auth = new PasswordAuthenticationMethod(userName, password);
            ConnectionInfo info = Proxy == null || Proxy.ProxyType == FtpProxyType.None
                ? new ConnectionInfo(m_Host, m_Port, userName, auth)
                : new ConnectionInfo(m_Host, m_Port, userName,
                    Proxy.ProxyType == FtpProxyType.HttpConnect ? ProxyTypes.Http : Proxy.ProxyType == FtpProxyType.Socks5 ? ProxyTypes.Socks5 : ProxyTypes.Socks4,
                    Proxy.Host, Proxy.Port, Proxy.UserName, Proxy.Password, auth);
            var client = new SftpClient(info);
            Run("connect " + userName + "@" + m_Host + ":" + m_Port, () => { client.Connect(); return 0; });
            m_Client = client;
            if (ResponseRead != null) ResponseRead(this, new SftpResponseReadEventArgs { Response = info.ServerVersion });
            SetState(SftpState.Connected);
        }

        /// <summary>Runs an SSH.NET call, telling CommandSent what is asked; its failures become SftpException.</summary>
        private T Run<T>(string command, Func<T> call)
        {
            if (CommandSent != null) CommandSent(this, new SftpCommandSentEventArgs { Command = command });
            try { return call(); }
            catch (SshException ex) { throw new SftpException(ex.Message, ex); }
        }

        private SftpClient Client
        {
            get
            {
                if (m_State != SftpState.Connected) throw new InvalidOperationException("Not logged in.");
                return m_Client;
            }
        }

        public void CreateDirectory(string remotePath) { Run("mkdir " + remotePath, () => { Client.CreateDirectory(remotePath); return 0; }); }

        public void RemoveDirectory(string remotePath) { Run("rmdir " + remotePath, () => { Client.DeleteDirectory(remotePath); return 0; }); }

        public void DeleteFile(string remotePath) { Run("rm " + remotePath, () => { Client.DeleteFile(remotePath); return 0; }); }

        public void Rename(string fromPath, string toPath) { Run("rename " + fromPath + " " + toPath, () => { Client.RenameFile(fromPath, toPath); return 0; }); }

        public bool FileExists(string remotePath)
        {
            return Run("stat " + remotePath, () => Client.Exists(remotePath) && Client.GetAttributes(remotePath).IsRegularFile);
        }

        public bool DirectoryExists(string remotePath)
        {
            return Run("stat " + remotePath, () => Client.Exists(remotePath) && Client.GetAttributes(remotePath).IsDirectory);
        }

        /// <summary>The names of the entries of a folder.</summary>
        public string[] GetNameList(string remotePath)
        {
            return Run("ls " + remotePath, () => Client.ListDirectory(remotePath).Where(f => f.Name != "." && f.Name != "..").Select(f => f.Name).ToArray());
        }

        public Stream GetUploadStream(string remotePath)
        {
            return Transfer(Run("put " + remotePath, () => (Stream)Client.Open(remotePath, FileMode.Create, FileAccess.Write)));
        }

        public Stream GetDownloadStream(string remotePath)
        {
            return Transfer(Run("get " + remotePath, () => (Stream)Client.OpenRead(remotePath)));
        }

        private Stream Transfer(Stream data)
        {
            m_Transfer = new TransferStream(data, (total, since, finished) =>
            {
                if (TransferProgress != null)
                    TransferProgress(this, new SftpTransferProgressEventArgs { BytesTransferred = total, BytesSinceLastEvent = since, Finished = finished });
            }, () => m_Transfer = null);
            return m_Transfer;
        }

        /// <summary>Stops the running transfer by closing its remote file.</summary>
        public void AbortTransfer()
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
            if (m_State != SftpState.Disposed) SetState(SftpState.Disconnected);
        }

        public void Dispose()
        {
            if (m_State == SftpState.Disposed) return;
            if (m_Client != null) { m_Client.Dispose(); m_Client = null; }
            SetState(SftpState.Disposed);
        }
    }
}
