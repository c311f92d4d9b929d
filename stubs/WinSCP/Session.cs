// Stand-in for the WinSCP .NET assembly (not in the repo; it drives WinSCP.exe): the SFTP
// session calls the project makes, handed on to SSH.NET.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Renci.SshNet;

namespace WinSCP
{
    /// <summary>
    /// Only SFTP is defined here, while WinSCP's Protocol also offers Scp, Ftp and Webdav.
    /// </summary>
    public enum Protocol { Sftp }

    public enum TransferMode { Binary }

    public class SessionOptions
    {
        public Protocol Protocol { get; set; }
        public string HostName { get; set; }
        public int PortNumber { get; set; } = 22;
        public string UserName { get; set; }
        public string Password { get; set; }
        /// <summary>"ssh-... bits fingerprint": the MD5 (aa:bb:...) or SHA-256 (Base64) fingerprint of the server's key.</summary>
        public string SshHostKeyFingerprint { get; set; }
    }

    public class TransferOptions
    {
        public TransferMode TransferMode { get; set; }
    }

    public class TransferEventArgs
    {
        /// <summary>The path of the file on the side it came from.</summary>
        public string FileName { get; internal set; }
        public string Destination { get; internal set; }
    }

    public class TransferOperationResult
    {
        public List<TransferEventArgs> Transfers { get; } = new List<TransferEventArgs>();
        public List<Exception> Failures { get; } = new List<Exception>();

        /// <summary>Throws the first failure, if any.</summary>
        public void Check()
        {
            if (Failures.Count > 0) throw Failures[0];
        }
    }

    public class Session : IDisposable
    {
        private SftpClient client;

        public void Open(SessionOptions options)
        {
            client = new SftpClient(options.HostName, options.PortNumber, options.UserName, options.Password);
            string expected = (options.SshHostKeyFingerprint ?? "").Split(' ').Last().TrimEnd('=');
            client.HostKeyReceived += (sender, e) =>
                e.CanTrust = expected == string.Join(":", e.FingerPrint.Select(b => b.ToString("x2"))) || expected == e.FingerPrintSHA256.TrimEnd('=');
            client.Connect();
        }

        /// <summary>Downloads the remote files that match the path's name pattern into the local folder.</summary>
        public TransferOperationResult GetFiles(string remotePath, string localPath, bool remove, TransferOptions options)
        {
            var result = new TransferOperationResult();
            string folder = remotePath.Substring(0, remotePath.LastIndexOf('/') + 1);
            string pattern = "^" + System.Text.RegularExpressions.Regex.Escape(remotePath.Substring(folder.Length)).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            string localFolder = localPath.Replace('\\', Path.DirectorySeparatorChar);
            // Only regular files directly in the one folder are listed and fetched, unlike WinSCP,
            // whose GetFiles also downloads matching subfolders together with their content.
            foreach (var file in client.ListDirectory(folder == "" ? "." : folder).Where(f => f.IsRegularFile && System.Text.RegularExpressions.Regex.IsMatch(f.Name, pattern)))
            {
                string destination = Path.Combine(localFolder, file.Name);
                try
                {
                    using (var stream = File.Create(destination)) client.DownloadFile(file.FullName, stream);
                    if (remove) client.DeleteFile(file.FullName);
                    result.Transfers.Add(new TransferEventArgs { FileName = file.FullName, Destination = destination });
                }
                catch (Exception ex)
                {
                    result.Failures.Add(ex);
                }
            }
            return result;
        }

        public void RemoveFile(string path)
        {
            client.DeleteFile(path);
        }

        public void Close()
        {
            client?.Disconnect();
        }

        public void Dispose()
        {
            client?.Dispose();
        }
    }
}
