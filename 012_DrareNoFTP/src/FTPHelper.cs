using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;

using Renci.SshNet;
using BaseClient = Renci.SshNet.BaseClient;
using DrareNo;
using Renci.SshNet.Sftp;
using ErrorCode = DrareNo.Base.ErrorCode;
using Renci.SshNet.Common;

namespace DrareNo.FTP
{
    public static class FtpHelper
    {
        /// <summary>
        /// The single SFTP session used by every SFTP method. SftpConnect replaces it and
        /// SftpDisconnect clears it, so callers share one connection and one working directory.
        /// </summary>
        private static SftpClient _client;
        
        /// <summary>
        /// Sends a print-working-directory request as a probe. A response means the server accepted
        /// the login. Any failure, whether DNS, refused connection or bad credentials, becomes a
        /// ServerInvalid ICException.
        /// </summary>
        internal static void CheckFtpConnection(string host, int port, string path, string username, string password)
        {
            try
            {
                var builder = new UriBuilder("ftp", host, port, path);
                var request = (FtpWebRequest)WebRequest.Create(builder.Uri);
                request.UseBinary = true;
                // Closes the control connection after this single request instead of keeping it
                // for reuse.
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.PrintWorkingDirectory;
                request.Credentials = new NetworkCredential(username, password);

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.ServerInvalid, "Invalid connection",
                    string.Format("FTP connection faild to {0}:{1}/{2}", host, port, path), exception);
            }
        }
        
        public static bool FindFtpDirectory(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.Method = WebRequestMethods.Ftp.ListDirectory;
                request.Credentials = new NetworkCredential(username, password);

                using (var response = (FtpWebResponse)request.GetResponse()) 
                    return true;
            }
            catch (WebException)
            {
                return false;
            }
        }
        
        /// <summary>
        /// Any failure, including a server refusal when the folder already exists, becomes an
        /// Internal ICException.
        /// </summary>
        public static void CreateFtpFolder(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.UseBinary = true;
                request.Method = WebRequestMethods.Ftp.MakeDirectory;
                request.Credentials = new NetworkCredential(username, password);

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error", 
                    string.Format("Error creating directory ({0}) through FTP.", path), exception);
            }
        }

        /// <summary>
        /// Asks for the size of the file at the URI; a server error response returns false.
        /// </summary>
        public static bool FindFtpFile(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.Method = WebRequestMethods.Ftp.GetFileSize;
                request.Credentials = new NetworkCredential(username, password);

                using (var response = (FtpWebResponse)request.GetResponse())
                    return true;
            }
            catch (WebException)
            {
                return false;
            }
        }
        
        /// <summary>
        /// Uploads the whole source file as one request. The file is read fully into memory, and
        /// ContentLength is set to its byte count.
        /// </summary>
        public static void CreateFtpFile(string sourcePath, string destinationPath, string username, string password)
        {
            try
            {
                var fileBytes = File.ReadAllBytes(sourcePath);
                var request = (FtpWebRequest)WebRequest.Create(new Uri(destinationPath));
                request.UseBinary = true;
                request.Method = WebRequestMethods.Ftp.UploadFile;
                request.Credentials = new NetworkCredential(username, password);
                request.ContentLength = fileBytes.Length;
                // The body must be written and the stream closed before GetResponse, which
                // completes the upload and reports the server's answer.
                using (var stream = request.GetRequestStream())
                    stream.Write(fileBytes, 0, fileBytes.Length);

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error creating file {0} from {1} through FTP.", destinationPath, sourcePath), exception);
            }
        }

        /// <summary>
        /// Requests a detailed listing and keeps only the entries that ListDirectory recognizes as
        /// directories. An empty listing gives an empty array.
        /// </summary>
        public static string[] GetFtpDirectories(string host, int port, string path, string username, string password)
        {
            try
            {
                var builder = new UriBuilder("ftp", host, port, path);
                var request = (FtpWebRequest)WebRequest.Create(builder.Uri);
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.ListDirectoryDetails;
                request.Credentials = new NetworkCredential(username, password);

                using (var response = (FtpWebResponse)request.GetResponse())
                {
                    var li = ListDirectory(response.GetResponseStream()) ??
                             new List<string>();
                    return li.ToArray();
                }
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error", 
                    string.Format("Error retrieving directories from {0}:{1}/{2} through FTP.", host, port, path), 
                    exception);
            }
        }

        internal static void CheckFtpsConnection(string host, int port, string path, string username, string password)
        {
            try
            {
                var builder = new UriBuilder("ftp", host, port, path);
                var request = (FtpWebRequest)WebRequest.Create(builder.Uri);
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.PrintWorkingDirectory;
                request.Credentials = new NetworkCredential(username, password);
                // This callback is set on ServicePointManager, so it applies to every TLS
                // connection in the process and stays set after this method returns.
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.ServerInvalid, "Invalid connection",
                    string.Format("FTPs connection failed to {0}:{1}/{2} through FTPs", host, port, path), exception);
            }
        }

        /// <summary>
        /// Accepts a certificate with no errors. When chain errors are the only error, it checks
        /// each chain status: UntrustedRoot is skipped when the certificate's subject equals its
        /// issuer, and any other status except NoError rejects the certificate. A self-signed
        /// certificate whose only status is UntrustedRoot is accepted, but a certificate issued by
        /// another party with the same status is rejected. A name mismatch, alone or together with
        /// chain errors, is rejected because the value is no longer exactly
        /// RemoteCertificateChainErrors.
        /// </summary>
        public static bool AcceptCertificate(Object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
        {
            if (sslPolicyErrors == SslPolicyErrors.None)
                return true;
            if (sslPolicyErrors == SslPolicyErrors.RemoteCertificateChainErrors)
            {
                if (chain != null)
                {
                    foreach (var status in chain.ChainStatus)
                    {
                        if (certificate.Subject == certificate.Issuer && status.Status == X509ChainStatusFlags.UntrustedRoot)
                            continue;
                        if (status.Status != X509ChainStatusFlags.NoError)
                            return false;
                    }
                }

                // Also reached when chain is null, so chain errors with no chain object are
                // accepted.
                return true;
            }
            return false;
        }
        
        /// <summary>
        /// FTPS version of FindFtpDirectory. Only a WebException maps to false.
        /// </summary>
        public static bool FindFtpsDirectory(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.ListDirectory;
                request.Credentials = new NetworkCredential(username, password);
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;

                using (var response = (FtpWebResponse)request.GetResponse())
                    return true;
            }
            catch (WebException)
            {
                return false;
            }
        }

        /// <summary>
        /// FTPS version of CreateFtpFolder; failures become an Internal ICException.
        /// </summary>
        public static void CreateFtpsFolder(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.MakeDirectory;
                request.Credentials = new NetworkCredential(username, password);
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error", 
                    string.Format("Error creating directory ({0}) through FTPs.", path), exception);
            }
        }

        /// <summary>
        /// FTPS version of FindFtpFile, using the size request over TLS.
        /// </summary>
        public static bool FindFtpsFile(string path, string username, string password)
        {
            try
            {
                var request = (FtpWebRequest)WebRequest.Create(new Uri(path));
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.GetFileSize;
                request.Credentials = new NetworkCredential(username, password);
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;

                using (var response = (FtpWebResponse)request.GetResponse())
                    return true;
            }
            catch (WebException)
            {
                return false;
            }
        }

        /// <summary>
        /// FTPS version of CreateFtpFile: the whole file is read into memory and written before the
        /// response is read.
        /// </summary>
        public static void CreateFtpsFile(string sourcePath, string destinationPath, string username, string password)
        {
            try
            {
                var fileBytes = File.ReadAllBytes(sourcePath);
                var request = (FtpWebRequest)WebRequest.Create(new Uri(destinationPath));
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.UploadFile;
                request.Credentials = new NetworkCredential(username, password);
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;
                request.ContentLength = fileBytes.Length;
                using (var stream = request.GetRequestStream())
                    stream.Write(fileBytes, 0, fileBytes.Length);

                using (var response = (FtpWebResponse)request.GetResponse()) {}
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error creating file {0} from {1} through FTPs.", destinationPath, sourcePath), exception);
            }
        }

        /// <summary>
        /// Same listing and parsing as GetFtpDirectories, sent over TLS.
        /// </summary>
        public static string[] GetFtpsDirectories(string host, int port, string path, string username, string password,
            string certificatePath)
        {
            try
            {
                var builder = new UriBuilder("ftp", host, port, path);
                var request = (FtpWebRequest)WebRequest.Create(builder.Uri);
                request.EnableSsl = true;
                request.UseBinary = true;
                request.KeepAlive = false;
                request.Method = WebRequestMethods.Ftp.ListDirectoryDetails;
                request.Credentials = new NetworkCredential(username, password);
                ServicePointManager.ServerCertificateValidationCallback = AcceptCertificate;

                using (var response = (FtpWebResponse)request.GetResponse())
                {
                    var li = ListDirectory(response.GetResponseStream()) ??
                             new List<string>();
                    return li.ToArray();
                }
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error retrieving directories from {0} through FTPs.", path), exception);
            }
        }

        /// <summary>
        /// Opens the shared SFTP session. Password authentication is always offered, and
        /// private-key authentication is added when keyFiles is not null. The optional fingerprint
        /// is parsed before connecting because the host key handler reads it during the handshake.
        /// Any failure, including a bad fingerprint string, becomes an Unavailable ICException.
        /// </summary>
        internal static void SftpConnect(string host, int port, string hostKeyFingerprint, bool disableHostKeyVerification,
            string path, string username, string password, PrivateKeyFile[] keyFiles)
        {
            try
            {
                const int fingerPrintLength = 16;
                var authMethods = keyFiles != null
                    ? new List<AuthenticationMethod>() {new PasswordAuthenticationMethod(username, password),new PrivateKeyAuthenticationMethod(username, keyFiles)}
                    : new List<AuthenticationMethod>() {new PasswordAuthenticationMethod(username, password)};

                _client = new SftpClient(new ConnectionInfo(host, port, username, authMethods.ToArray()));
                if (_client == null)
                {
                    throw new ICException(ErrorCode.ApplicationFailure, "Unexpected error", "sFTP client is null");
                }

                // Resets both static settings on each connect so that an earlier connection's
                // fingerprint does not carry over.
                _hostKeyFingerprint = null;
                if (!string.IsNullOrEmpty(hostKeyFingerprint))
                {
                    _hostKeyFingerprint = new byte[fingerPrintLength];
                    var hostKeyFingerprintList = hostKeyFingerprint.Split(':');
                    // The fingerprint must be 16 colon-separated hex pairs, such as
                    // "1a:2b:...:ff". Convert.ToByte throws FormatException on a pair that is not
                    // hex.
                    if (hostKeyFingerprintList.Length == fingerPrintLength)
                    {
                        for (int i = 0; i < fingerPrintLength; i++)
                        {
                            _hostKeyFingerprint[i] = Convert.ToByte(hostKeyFingerprintList[i], 16);
                        }
                    }
                }
                _disableHostKeyVerification = disableHostKeyVerification;

                // The handler is attached before Connect so it runs during the handshake. A new
                // client is created each time, so the handler is never attached twice to one
                // client.
                _client.HostKeyReceived += client_HostKeyReceived;
                _client.Connect();
            }
            catch (Exception e)
            {
                throw new ICException(ErrorCode.Unavailable, "Unavailable server", "Error connecting sFTP client", e);
            }
        }

        /// <summary>
        /// Trusts any host key when verification is disabled. Otherwise, if a fingerprint was
        /// given, it compares the first 16 bytes of the received fingerprint and trusts the key
        /// only if all of them match. With no fingerprint given, CanTrust keeps the value the event
        /// arrived with.
        /// </summary>
        private static void client_HostKeyReceived(object sender, HostKeyEventArgs e)
        {
            if (_disableHostKeyVerification)
            {
                e.CanTrust = true;
                return;
            }
            if (_hostKeyFingerprint != null)
            {
                bool fingerprintMatch = true;
                for (int i = 0; i < 16; i++)
                {
                    if (e.FingerPrint[i] != _hostKeyFingerprint[i])
                    {
                        fingerprintMatch = false;
                        break;
                    }
                }
                e.CanTrust = fingerprintMatch;
            }
        }

        private static byte[] _hostKeyFingerprint;
        private static bool _disableHostKeyVerification;
        /// <summary>
        /// Does nothing when no session exists. _client is cleared only after Disconnect succeeds,
        /// so a failed disconnect leaves the client in place.
        /// </summary>
        public static void SftpDisconnect()
        {
            try
            {
                if (_client == null)
                {
                    return;
                }

                _client.Disconnect();
                _client = null;
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error", @"Error disconnecting sFTP client.",
                    exception);
            }
        }

        /// <summary>
        /// Tries SSH.NET's own key file loader first. On failure it logs the error and converts the
        /// file as a PuTTY key. FromPuttyPrivateKey returns null when the key cannot be read, so
        /// this method can return null without throwing.
        /// </summary>
        public static PrivateKeyFile GetPrivateKeyFromFile(string keyPath, string password)
        {
            try
            {
                return new PrivateKeyFile(keyPath, password);
            }
            catch (Exception exception)
            {
                Logger.TraceException(exception);
                try
                {
                    return FromPuttyPrivateKey(keyPath, password);
                }
                catch (Exception e)
                {
                    throw new ICException(ErrorCode.Internal, "Internal error",
                        "Error retrieving private key from Putty formatted file.", e);
                }
            }
        }
        
        /// <summary>
        /// Exports the certificate's private key as RSA PEM and loads it into a PrivateKeyFile. An
        /// empty PEM raises an ICException, which the outer catch wraps again as "Unable to get
        /// private key from certificate".
        /// </summary>
        public static PrivateKeyFile GetPrivateKeyFromCertificate(Chilkat.Cert certificate, string password)
        {
            try
            {
                var privateKey = certificate.ExportPrivateKey();
                if (string.IsNullOrEmpty(privateKey.GetRsaPem()))
                {
                    throw new ICException(ErrorCode.Internal, "Internal error",
                        "Unable to get private key from certificate");
                }
                try
                {
                    using (var memoryStream = new MemoryStream())
                    {
                        var streamWriter = new StreamWriter(memoryStream);
                        // The writer is flushed and the stream rewound to 0 so that PrivateKeyFile
                        // reads the whole PEM text from the start.
                        streamWriter.Write(privateKey.GetRsaPem());
                        streamWriter.Flush();
                        memoryStream.Position = 0;
                        return new PrivateKeyFile(memoryStream);
                    }
                }
                catch (Exception exception)
                {
                    throw new ICException(ErrorCode.Internal, "Error retrieving private key from certificate.", exception);
                }
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    "Unable to get private key from certificate",
                    exception);
            }
        }

        /// <summary>
        /// Returns the first certificate in the current user's store whose serial number, issuer CN
        /// and subject CN all match exactly, that has not expired and that has a key container.
        /// Returns null if there is none.
        /// </summary>
        public static Chilkat.Cert GetCertificateFromWindowsStore(string sn, string icn, string scn)
        {
            try
            {
                var certstore = new Chilkat.CertStore();
                certstore.OpenCurrentUserStore(true);
                for (int i = 0; i < certstore.NumCertificates; i++)
                {
                    var crt = certstore.GetCertificate(i);
                    if ((crt.SerialNumber == sn) && (crt.IssuerCN == icn) && (crt.SubjectCN == scn) && (!crt.Expired) &&
                        (crt.HasKeyContainer))
                    {
                        return crt;
                    }
                }
                return null;
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error", "Error retrieving certificate drom Windows store", exception);
            }
        }

        /// <summary>
        /// Temporarily changes the working directory to path, lists its entries and matches name
        /// ignoring case. It restores the previous directory before returning true or false.
        /// </summary>
        public static bool FindSftp(string path, string name)
        {
            try
            {
                if (_client == null)
                {
                    throw new ICException(ErrorCode.Internal, "Internal error", "sFTP client is null.");
                }

                var currentDir = _client.WorkingDirectory;

                // Change working directory to required
                _client.ChangeDirectory(path);

                foreach (var filetoDouble in _client.ListDirectory("."))
                {
                    if (filetoDouble.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase))
                    {
                        _client.ChangeDirectory(currentDir);
                        return true;
                    }
                }
                _client.ChangeDirectory(currentDir);
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error while checking if object exists ({0}) through sFTP.", path), exception);
            }

            return false;
        }

        /// <summary>
        /// Creates name relative to path, then returns to the previous working directory.
        /// </summary>
        public static void CreateSftpFolder(string path, string name)
        {
            try
            {
                if (_client == null)
                {
                    throw new ICException(ErrorCode.Internal, "Internal error", "sFTP lient is null");
                }

                var currentDir = _client.WorkingDirectory;

                // Change working directory to required
                _client.ChangeDirectory(path);

                _client.CreateDirectory(name);
                _client.ChangeDirectory(currentDir);
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error creating directory ({0}) through sFTP.", path), exception);
            }
        }

        /// <summary>
        /// Uploads the local file into destinationPath under destinationName. canOverwrite is
        /// passed to UploadFile, which decides whether an existing file may be replaced. The local
        /// file is opened before the directory change.
        /// </summary>
        public static void CreateSftpFile(string sourcePath, string destinationPath, string destinationName, bool canOverwrite)
        {
            try
            {
                if (_client == null)
                {
                    throw new ICException(ErrorCode.Internal, "Internal error", "sFTP lient is null");
                }

                using (var fileStream = File.OpenRead(sourcePath))
                {
                    var currentDir = _client.WorkingDirectory;

                    // Change working directory to required
                    _client.ChangeDirectory(destinationPath);

                    _client.UploadFile(fileStream, destinationName, canOverwrite);
                    _client.ChangeDirectory(currentDir);
                }
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error creating file ({0}) in directory {1} through sFTP.", destinationName, destinationPath),
                    exception);
            }
        }

        /// <summary>
        /// Lists subdirectories without changing the working directory. Names starting with "." are
        /// skipped, which also drops the "." and ".." entries.
        /// </summary>
        public static string[] GetSftpDirectories(string path)
        {
            try
            {
                if (_client == null)
                {
                    throw new ICException(ErrorCode.Internal, "Internal error", "sFTP lient is null");
                }

                // The path is appended to the working directory with no separator added, and
                // backslashes become slashes: "/home/u" plus "/in\sub" gives "/home/u/in/sub".
                path = string.Format("{0}{1}", _client.WorkingDirectory, path.Replace('\\', '/'));
                var directories = new List<string>();
                var files = _client.ListDirectory(path);
                if (files == null)
                {
                    return directories.ToArray();
                }
                foreach (var file in files)
                {
                    if (file.IsDirectory && !file.Name.StartsWith("."))
                    {
                        directories.Add(file.Name);
                    }
                }
                return directories.ToArray();
            }
            catch (Exception exception)
            {
                throw new ICException(ErrorCode.Internal, "Internal error",
                    string.Format("Error retrieving directories from {0} through sFTP.", path), exception);
            }
        }

        /// <summary>
        /// Loads a PuTTY key with Chilkat and converts it to an OpenSSH private key that SSH.NET
        /// can read. The key is tried first without a password and then with the given one. If both
        /// attempts fail, the error is logged and null is returned.
        /// </summary>
        public static PrivateKeyFile FromPuttyPrivateKey(String ppkFile, String password)
        {          
            // This code will load most PPK files (this includes .ppk files 
            // originating from PuTTYgen as well as those from other programs).
            var key = new Chilkat.SshKey();
            PrivateKeyFile privateKey;

            bool passwordRequired = false;
            String ppk = key.LoadText(ppkFile);
            bool success = key.FromPuttyPrivateKey(ppk);
            if (success != true)
            {
                // One common reason for failure is a password is required.
                // Supply the password and try again...
                key.Password = password;
                success = key.FromPuttyPrivateKey(ppk);
                if (success)
                {
                    passwordRequired = true;
                }
                else
                {
                    Logger.TraceVerbose("FTP.FtpHelper.FromPuttyPrivateKey:: key.LastErrorText " + key.LastErrorText);
                    return null;
                }
            }
          
            // When a password was needed, the OpenSSH text is exported with its boolean argument
            // set to true and the same password is passed to PrivateKeyFile. An unprotected key is
            // exported and loaded without one.
            if (!passwordRequired)
            {
                var rsaPem = key.ToOpenSshPrivateKey(false);
                using (var memoryStream = new MemoryStream())
                {
                    var streamWriter = new StreamWriter(memoryStream);
                    streamWriter.Write(rsaPem);
                    streamWriter.Flush();
                    memoryStream.Position = 0;
                    privateKey = new PrivateKeyFile(memoryStream);
                }
            }
            else
            {
                key.Password = password;
                var rsaPem = key.ToOpenSshPrivateKey(true);
                using (var memoryStream = new MemoryStream())
                {
                    var streamWriter = new StreamWriter(memoryStream);
                    streamWriter.Write(rsaPem);
                    streamWriter.Flush();
                    memoryStream.Position = 0;
                    privateKey = new PrivateKeyFile(memoryStream, password);
                }
            }
            return privateKey;
        }

        // This function extracts a list of directories from a FTP or FTPS request
        private static List<string> ListDirectory(Stream stream)
        {
            // Parses a Unix-style listing. In "drwxr-xr-x 2 user group 4096 Jan 5 12:30 reports",
            // the leading "d" marks a directory and "reports" is added. Lines that do not match
            // the pattern, such as a "total 8" header or a DOS-style listing, give an empty dir
            // group and are skipped. Entries starting with "-" or "l" are skipped as well.
            var directories = new List<string>();
            StringBuilder result = new StringBuilder();
            using (var reader = new StreamReader(stream))
            {
                var line = reader.ReadLine();
                while (line != null)
                {
                    result.Append(line);
                    result.Append("\n");
                    line = reader.ReadLine();
                }
                // remove last \n
                var lastNewLine = result.ToString().LastIndexOf('\n');
                if (lastNewLine >= 0)
                    result.Remove(lastNewLine, 1);
                // Joining, trimming the final newline and splitting gives back the lines as read.
                // An empty response becomes one empty line, which matches nothing.
                var lines = result.ToString().Split('\n');
                // Owner and group must be word characters, and the time or year must be 4 or 5
                // digits or colons, such as "2023" or "12:30". Everything after that, spaces
                // included, is taken as the file name.
                var pattern = @"^(?<dir>[\-ld])(?<permission>[\-rwx]{9})\s+(?<filecode>\d+)\s+(?<owner>\w+)\s+(?<group>\w+)\s+(?<size>\d+)\s+(?<month>\w{3})\s+(?<day>\d{1,2})\s+(?<timeyear>[\d:]{4,5})\s+(?<filename>(.*))$";
                foreach (var line2 in lines)
                {
                    var regex = new Regex(pattern);
                    var match = regex.Match(line2);
                    string currentDir = match.Groups["dir"].ToString();
                    string filename = match.Groups["filename"].ToString();
                    if (currentDir == @"d")
                    {
                        directories.Add(filename);
                    }
                }
            }
            return directories;
        }
    }
}
