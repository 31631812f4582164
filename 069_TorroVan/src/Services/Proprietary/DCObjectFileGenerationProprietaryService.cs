/*
 * Forwards report, mail and file generation calls to the static API.DCObjectFileGeneration
 * methods, each with the stored Connection. Overview reports can go two ways from the same create
 * data: SubmitOverviewReport returns a list of codes, while GenerateOverviewDirectly returns full
 * report info. Extraction also has a direct call. The tree and thesaurus report calls each return
 * one code, and the PDF generation options are loaded and saved as a whole.
 */
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class DCObjectFileGenerationProprietaryService : IDCObjectFileGenerationService, IService
    {
        private Connection dcc;
                
        public DCObjectFileGenerationProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }
        
        /// <summary>
        /// Returns codes rather than report content, whereas GenerateOverviewDirectly below returns
        /// MReportFullInfo items for the same input type.
        /// </summary>
        public IList<MCode> SubmitOverviewReport(MOverviewCreateData createData)
        {
            return API.DCObjectFileGeneration.SubmitOverviewReport(createData, dcc);
        }

        public void SendMail(MDCObjectMail mail)
        {
            API.DCObjectFileGeneration.SendMail(mail, dcc);
        }

        /// <summary>
        /// Returns nothing, so any failed check can reach the caller only as an exception from the
        /// API layer.
        /// </summary>
        public void CheckLinkValidity(MString link)
        {
            API.DCObjectFileGeneration.CheckLinkValidity(link, dcc);
        }

        public IList<MReportFullInfo> GenerateOverviewDirectly(MOverviewCreateData createData)
        {
            return API.DCObjectFileGeneration.GenerateOverviewDirectly(createData, dcc);
        }

        public IList<MReportFullInfoList> GenerateExtractionDirectly(MExtractionList extractionList)
        {
            return API.DCObjectFileGeneration.GenerateExtractionDirectly(extractionList, dcc);
        }

        /// <summary>
        /// Takes a list of root codes, while the three thesaurus reports each take a single code.
        /// </summary>
        public MCode GenerateHierarchicalTreeReport(MCodeList roots) 
        {
            return API.DCObjectFileGeneration.GenerateHierarchicalTreeReport(roots, dcc);
        }

        public MCode GenerateHierarchicalThesaurusReport(MCode code) 
        {
            return API.DCObjectFileGeneration.GenerateHierarchicalThesaurusReport(code, dcc);
        }

        public MCode GenerateAlphabeticalThesaurusReport(MCode code) 
        {
            return API.DCObjectFileGeneration.GenerateAlphabeticalThesaurusReport(code, dcc);
        }

        public MCode GenerateInvAlphabeticalThesaurusReport(MCode code) 
        {
            return API.DCObjectFileGeneration.GenerateInvAlphabeticalThesaurusReport(code, dcc);
        }

        public MDatabasePdfGenerationOptions LoadConfiguration()
        {
            return API.DCObjectFileGeneration.LoadConfiguration(dcc);
        }

        public void SaveConfiguration(MDatabasePdfGenerationOptions pdfGenerationConfiguration)
        {
            API.DCObjectFileGeneration.SaveConfiguration(pdfGenerationConfiguration, dcc);
        }
    }
}
