// Stands in for the commercial crypto library's certificate store, certificate and SSH key classes (namespace Chilkat):
// the current user's X.509 store of .NET, and PuTTY keys read by SSH.NET, each private key written as PKCS#1 PEM.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Numerics;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using Renci.SshNet;
using Renci.SshNet.Security;

namespace Chilkat
{
    public class CertStore
    {
        private X509Certificate2[] certs = new X509Certificate2[0];

        public bool OpenCurrentUserStore(bool readOnly)
        {
            var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            store.Open(readOnly ? OpenFlags.ReadOnly : OpenFlags.ReadWrite);
            certs = store.Certificates.Cast<X509Certificate2>().ToArray();
            store.Close();
            return true;
        }

        public int NumCertificates { get { return certs.Length; } }

        public Cert GetCertificate(int index) { return new Cert(certs[index]); }
    }

    public class Cert
    {
        private readonly X509Certificate2 cert;

        public Cert(X509Certificate2 cert) { this.cert = cert; }

        public string SerialNumber { get { return cert.SerialNumber; } }
        public string IssuerCN { get { return cert.GetNameInfo(X509NameType.SimpleName, true); } }
        public string SubjectCN { get { return cert.GetNameInfo(X509NameType.SimpleName, false); } }
        public bool Expired { get { return cert.NotAfter < DateTime.Now; } }
        public bool HasKeyContainer { get { return cert.HasPrivateKey; } }

        public PrivateKey ExportPrivateKey()
        {
            RSAParameters p = ((RSA)cert.PrivateKey).ExportParameters(true);
            return new PrivateKey(Pem.Rsa(new[] { p.Modulus, p.Exponent, p.D, p.P, p.Q, p.DP, p.DQ, p.InverseQ }.Select(b => new BigInteger(Enumerable.Reverse(b).Concat(new byte[] { 0 }).ToArray())), null));
        }
    }

    public class PrivateKey
    {
        private readonly string pem;
        public PrivateKey(string pem) { this.pem = pem; }
        public string GetRsaPem() { return pem; }
    }

    public class SshKey
    {
        private RsaKey key;
        public string Password { get; set; }
        public string LastErrorText { get; private set; } = "";

        public string LoadText(string path) { return File.ReadAllText(path); }

        /// <summary>Reads a PuTTY (or OpenSSH) RSA private key, with Password where it is encrypted.</summary>
        public bool FromPuttyPrivateKey(string text)
        {
            try
            {
                var file = new PrivateKeyFile(new MemoryStream(Encoding.ASCII.GetBytes(text)), Password);
                key = file.Key as RsaKey;
                LastErrorText = key == null ? "Not an RSA key" : "";
                return key != null;
            }
            catch (Exception e)
            {
                LastErrorText = e.Message;
                return false;
            }
        }

        /// <summary>The key as PKCS#1 PEM, AES-128-CBC encrypted with Password when asked.</summary>
        public string ToOpenSshPrivateKey(bool encrypt)
        {
            return Pem.Rsa(new[] { key.Modulus, key.Exponent, key.D, key.P, key.Q, key.DP, key.DQ, key.InverseQ }, encrypt ? Password : null);
        }
    }

    internal static class Pem
    {
        internal static string Rsa(IEnumerable<BigInteger> numbers, string password)
        {
            var body = new List<byte> { 2, 1, 0 };
            foreach (BigInteger n in numbers) body.AddRange(Der(2, Enumerable.Reverse(n.ToByteArray()).ToArray()));
            byte[] der = Der(0x30, body.ToArray());
            string headers = "";
            if (password != null)
            {
                byte[] iv = new byte[16];
                using (var rng = RandomNumberGenerator.Create()) rng.GetBytes(iv);
                using (var aes = Aes.Create())
                using (var md5 = MD5.Create())
                {
                    // the PEM key: MD5(password + first 8 bytes of the IV)
                    aes.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(password).Concat(iv.Take(8)).ToArray());
                    aes.IV = iv;
                    der = aes.CreateEncryptor().TransformFinalBlock(der, 0, der.Length);
                }
                headers = "Proc-Type: 4,ENCRYPTED\nDEK-Info: AES-128-CBC," + BitConverter.ToString(iv).Replace("-", "") + "\n\n";
            }
            string b64 = Convert.ToBase64String(der);
            var sb = new StringBuilder("-----BEGIN RSA PRIVATE KEY-----\n" + headers);
            for (int i = 0; i < b64.Length; i += 64) sb.Append(b64, i, Math.Min(64, b64.Length - i)).Append('\n');
            return sb.Append("-----END RSA PRIVATE KEY-----\n").ToString();
        }

        private static byte[] Der(byte tag, byte[] content)
        {
            var r = new List<byte> { tag };
            if (content.Length < 128) r.Add((byte)content.Length);
            else
            {
                byte[] len = Enumerable.Reverse(BitConverter.GetBytes(content.Length)).SkipWhile(b => b == 0).ToArray();
                r.Add((byte)(0x80 | len.Length));
                r.AddRange(len);
            }
            r.AddRange(content);
            return r.ToArray();
        }
    }
}
