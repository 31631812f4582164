// Stands in for the licence centre's CertManager and certificate validator. The licence server's embedded
// certificates are not to be had, so there is no certificate here: the secured channel cannot be opened.
using System.Collections.Generic;
using System.IdentityModel.Selectors;
using System.IdentityModel.Tokens;
using System.Security.Cryptography.X509Certificates;

namespace BRAROZO.LicenseCenter.LicenseService
{
    public static class CertManager
    {
        public static string ServiceCertificateTrustedSubject { get { return string.Empty; } }
        public static string ServiceCertificateThumbprint { get { return string.Empty; } }

        public static class LicenseClient
        {
            public static string CertificateString { get { return string.Empty; } }
        }
    }
}

namespace BRAROZO.X4D.LicenseServer.Certificate
{
    /// <summary>accepts a service certificate only if its thumbprint is one of the given ones</summary>
    public class CertificateValidator : X509CertificateValidator
    {
        private readonly HashSet<string> _thumbprints;

        public CertificateValidator(IEnumerable<string> thumbprints)
        {
            _thumbprints = new HashSet<string>(System.StringComparer.OrdinalIgnoreCase);
            foreach (string t in thumbprints)
                if (!string.IsNullOrEmpty(t))
                    _thumbprints.Add(t.Replace(" ", string.Empty));
        }

        public override void Validate(X509Certificate2 certificate)
        {
            if (certificate == null || !_thumbprints.Contains(certificate.Thumbprint))
                throw new SecurityTokenValidationException("service certificate not trusted");
        }
    }
}
