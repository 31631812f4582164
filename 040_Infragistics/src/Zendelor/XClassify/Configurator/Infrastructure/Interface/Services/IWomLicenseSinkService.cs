/*
 * Defines a contract for receiving license state: whether a license is expected, an expiry flag,
 * key-value license data, and error messages.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    using System.Collections.Generic;

    public interface IWomLicenseSinkService
    {
        bool WomLicenseExpected { get; }

        void SetLicenseExpired(bool value);

        void SetParameterList(Dictionary<string, string> licenseData);

        void SetLicenseError(string message);
    }
}
