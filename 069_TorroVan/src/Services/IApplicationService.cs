/*
 * Declares an application-wide service contract: zip import and export, a startup page lookup, and
 * license import plus license-request retrieval as binary content.
 */
using Newtonsoft.Json;
using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IApplicationService : IService
    {
        void ImportFromZip(MApplicationImport options);
        MBinaryContent ExportToZip(MApplicationExportOptions options);

        MString GetStartupPage();

        void ImportLicense(MBinaryContent license);
        MBinaryContent GetLicenseRequest();
    }
}
