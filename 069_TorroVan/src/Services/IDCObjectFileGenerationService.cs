/*
 * Declares report and file generation for objects. Some calls return report codes, and others
 * return report content directly. The contract also covers mail sending, link checking and a
 * load/save pair for MDatabasePdfGenerationOptions.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDCObjectFileGenerationService : IService
    {
		/// <summary>
		/// Takes the same MOverviewCreateData as GenerateOverviewDirectly. This call returns only
		/// codes, while the other returns MReportFullInfo entries.
		/// </summary>
		IList<MCode> SubmitOverviewReport(MOverviewCreateData createData);
		void SendMail(MDCObjectMail mail);
		void CheckLinkValidity(MString link);
		IList<MReportFullInfo> GenerateOverviewDirectly(MOverviewCreateData createData);
		IList<MReportFullInfoList> GenerateExtractionDirectly(MExtractionList extractionList);
		/// <summary>
		/// The hierarchical tree report takes a list of root codes. The three thesaurus reports
		/// below each take a single code. All four return one MCode.
		/// </summary>
		MCode GenerateHierarchicalTreeReport(MCodeList roots);
		MCode GenerateHierarchicalThesaurusReport(MCode code);
		MCode GenerateAlphabeticalThesaurusReport(MCode code);
		MCode GenerateInvAlphabeticalThesaurusReport(MCode code);
		MDatabasePdfGenerationOptions LoadConfiguration();
		void SaveConfiguration(MDatabasePdfGenerationOptions pdfGenerationConfiguration);
	}
}
