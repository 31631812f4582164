/*
 * Declares license access: parameter names and their values, an expiry check, three dialogs that
 * each take the main Form, and a RestrictedMode flag.
 */
using System.Windows.Forms;
using System.Collections.ObjectModel;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface ILicenseService
    {
        ReadOnlyCollection<string> GetParameterList();
        string GetParameterValue(string ParameterName);

        bool IsLicenseExpired();

        void ShowImportLicenseDialog(Form mainForm);
        void ShowLicenseInformation(Form mainForm);
        bool ShowLicenseExpirationDialog(Form mainForm);
        
        bool RestrictedMode { get; }
    }
}
