/*
 * Passes every report-generation, configuration, mail and link-check call straight to the
 * IDCObjectFileGenerationService given to the constructor, and returns its result unchanged.
 * Unlike PresentationDCObjectService, it keeps no cache and no state other than that one
 * reference. As a result, each call reaches the wrapped service, and any exception that service
 * throws reaches the caller directly.
 */
using System.Collections;
using System.Collections.Generic;

using TorroVan.Messages;
using TorroVan.Services;
using TorroVan.Services.Cache;

namespace TorroVan.Services.Cache
{
	public class PresentationDCObjectFileGenerationService : IDCObjectFileGenerationService, IService
	{
		#region Fields

		/// <summary>
		/// This is the only state, set once in the constructor. It is not checked for null, so a
		/// null argument fails only on the first delegated call.
		/// </summary>
		private IDCObjectFileGenerationService dcObjectFileGenerationService;

		#endregion

		#region Constructors

		public PresentationDCObjectFileGenerationService(IDCObjectFileGenerationService dcObjectFileGenerationService)
		{
			this.dcObjectFileGenerationService = dcObjectFileGenerationService;
		}

		#endregion

		#region Methods

		#region Global

		public IList<MCode> SubmitOverviewReport(MOverviewCreateData paramcreateData)
		{
			return dcObjectFileGenerationService.SubmitOverviewReport(paramcreateData);
		}

		public IList<MReportFullInfo> GenerateOverviewDirectly(MOverviewCreateData paramcreateData)
		{
			return dcObjectFileGenerationService.GenerateOverviewDirectly(paramcreateData);
		}

		public IList<MReportFullInfoList> GenerateExtractionDirectly(MExtractionList paramextractionList)
		{
			return dcObjectFileGenerationService.GenerateExtractionDirectly(paramextractionList);
		}

		public MCode GenerateHierarchicalTreeReport(MCodeList paramroots)
		{
			return dcObjectFileGenerationService.GenerateHierarchicalTreeReport(paramroots);
		}

		public MCode GenerateHierarchicalThesaurusReport(MCode paramcode)
		{
			return dcObjectFileGenerationService.GenerateHierarchicalThesaurusReport(paramcode);
		}

		public MCode GenerateAlphabeticalThesaurusReport(MCode paramcode)
		{
			return dcObjectFileGenerationService.GenerateAlphabeticalThesaurusReport(paramcode);
		}

		public MCode GenerateInvAlphabeticalThesaurusReport(MCode paramcode)
		{
			return dcObjectFileGenerationService.GenerateInvAlphabeticalThesaurusReport(paramcode);
		}

		/// <summary>
		/// The configuration is not cached here. A SaveConfiguration followed by LoadConfiguration
		/// therefore reads back whatever the wrapped service now holds.
		/// </summary>
		public MDatabasePdfGenerationOptions LoadConfiguration()
		{
			return dcObjectFileGenerationService.LoadConfiguration();
		}

		public void SaveConfiguration(MDatabasePdfGenerationOptions parampdfGenerationConfiguration)
		{
			dcObjectFileGenerationService.SaveConfiguration(parampdfGenerationConfiguration);
		}

		public void SendMail(MDCObjectMail mail)
		{
			dcObjectFileGenerationService.SendMail(mail);
		}

		public void CheckLinkValidity(MString link)
		{
			dcObjectFileGenerationService.CheckLinkValidity(link);
		}

		#endregion Global

		#endregion Methods
	}
}
