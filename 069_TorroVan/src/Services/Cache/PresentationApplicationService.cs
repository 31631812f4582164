/*
 * Passes each application call (zip import and export, startup page, license import and license
 * request) straight to the wrapped IApplicationService, with no caching.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	/// <summary>
	/// Holds no cache, so every call costs one call to the wrapped service.
	/// </summary>
	public class PresentationApplicationService : IApplicationService
	{
		private IApplicationService applicationService;

		public PresentationApplicationService(IApplicationService applicationService)
		{
			this.applicationService = applicationService;
		}
		public void ImportFromZip(MApplicationImport options)
		{		applicationService.ImportFromZip(options);
		}
		public MBinaryContent ExportToZip(MApplicationExportOptions options)
		{			return applicationService.ExportToZip(options);
		}
		public MString GetStartupPage()
		{			return applicationService.GetStartupPage();
		}
		public void ImportLicense(MBinaryContent license)
		{		applicationService.ImportLicense(license);
		}
		public MBinaryContent GetLicenseRequest()
		{			return applicationService.GetLicenseRequest();
		}
	}
}
