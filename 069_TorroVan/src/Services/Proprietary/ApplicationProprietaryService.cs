/*
 * Forwards application-level operations to the static API.Application methods, passing the
 * Connection held since construction as the last argument. These are zip import and export, the
 * startup page lookup, and license import and request.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class ApplicationProprietaryService : IApplicationService, IService
    {
        private Connection dcc;      
        
        public ApplicationProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public void ImportFromZip(MApplicationImport options)
        {
            API.Application.ImportFromZip(options, dcc);
        }

        public MBinaryContent ExportToZip(MApplicationExportOptions options)
        {
            return API.Application.ExportToZip(options, dcc);
        }

        /// <summary>
        /// Only the connection is passed to the API, so the result depends on nothing else given by
        /// the caller.
        /// </summary>
        public MString GetStartupPage()
        {
            return API.Application.GetStartupPage(dcc);
        }
        
        public void ImportLicense(MBinaryContent license) 
        {
            API.Application.ImportLicense(license, dcc);
        }

        public MBinaryContent GetLicenseRequest() 
        {
            return API.Application.GetLicenseRequest(dcc);
        }
    }
}
