/*
 * Extends WebClient to build requests with a chosen method, timeout and optional cookie container,
 * and to decide whether a server certificate is accepted. A certificate passes in three cases: the
 * TLS check reported no errors, its thumbprint is in the configured list, or a copy within its
 * validity dates sits in the current user's intermediate certification authority store. Otherwise
 * it is kept as LastInvalidCertificate. StoreCertificate adds a certificate to that same store, so
 * later checks accept it while its dates hold.
 */
using System;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;

namespace TorroVan.LowLevel
{
    class RestWebClient : WebClient
    {
        public RestWebClient( string[] trustedCertificateThumbPrints = null )
        {
            if (trustedCertificateThumbPrints != null)
            {
                this.TrustedCertificateThumbPrints = trustedCertificateThumbPrints;
            }
        }

        private static readonly CookieContainer cookieContainer = new CookieContainer();   

        public CookieContainer RequestCookieContainer { get; set; }

        public string[] TrustedCertificateThumbPrints { get; set; }

        public X509Certificate2 LastInvalidCertificate { get; private set; }

        protected override WebRequest GetWebRequest(Uri uri)
        {
            return base.GetWebRequest(uri);
        }

        /// <summary>
        /// Hooks this client's CertificateValidation into the request, so any TLS connection the
        /// request opens is judged there. The timeout is in milliseconds, as WebRequest.Timeout
        /// expects.
        /// </summary>
        public WebRequest GetWebRequest(Uri uri, string method, int timeout)
        {
            WebRequest request = GetWebRequest(uri);
            request.Timeout = timeout;
            HttpWebRequest httpRequest = request as HttpWebRequest;
            httpRequest.ServerCertificateValidationCallback += this.CertificateValidation;
            if (httpRequest != null && this.RequestCookieContainer != null)
            {
                httpRequest.CookieContainer = this.RequestCookieContainer;
            }
            request.Method = method;
            return request;
        }

        public bool CertificateValidation(object sender, X509Certificate cert, X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
        {
            var certificate2 = new X509Certificate2(cert);

            // Thumbprints are matched ordinally, so letter case counts. List entries must use the
            // uppercase hex that X509Certificate2.Thumbprint returns.
            if (sslPolicyErrors == System.Net.Security.SslPolicyErrors.None || (TrustedCertificateThumbPrints != null && TrustedCertificateThumbPrints.Any(t => string.CompareOrdinal(t, certificate2.Thumbprint) == 0)))
            {
                return true;
            }

            bool validCert = false;
            try
            {
                if (certificate2 != null)
                {
                    X509Store store = new X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser);
                    store.Open(OpenFlags.ReadOnly);
                    // validOnly is false, so the search does not check the chain; only the date
                    // test below decides.
                    X509Certificate2Collection certs = store.Certificates.Find(X509FindType.FindByThumbprint, certificate2.Thumbprint, false);

                    if (certs != null)
                    {
                        validCert = certs.OfType<X509Certificate2>().Where((x) =>
                        {
                            // A stored copy counts only while the current time lies between
                            // NotBefore and NotAfter.
                            return x.NotAfter > DateTime.Now && x.NotBefore <= DateTime.Now;
                        }).Any();
                    }

                    if (!validCert)
                    {
                        this.LastInvalidCertificate = certificate2;
                    }
                }
            }
            catch (Exception)
            {
            }
            // If opening or searching the store throws, control reaches this line with validCert
            // still false, and the certificate is refused.
            return validCert;
        }

        public static void StoreCertificate(X509Certificate2 cert )
        {
            using (X509Store store = new X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser))
            {
                store.Open(OpenFlags.ReadWrite);
                store.Add(cert);
            }
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            // Releases the certificate kept from the last failed check. A caller that still needs
            // it must take its own copy before disposing the client.
            if(this.LastInvalidCertificate != null)
            {
                this.LastInvalidCertificate.Dispose();
                this.LastInvalidCertificate = null;
            }
        }
    }
}
