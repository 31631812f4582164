/*
 * Gives access to digital signatures through IDigitalSignatureService. Each method hands its
 * arguments, followed by the connection stored at construction, to the matching static
 * API.DigitalSignature operation and returns its result unchanged. Signing comes in pairs:
 * PrepareSign then Sign for one signature, and PrepareSignBatch then SignBatch for many. This
 * class forwards each call on its own and keeps nothing between them, so it does not check whether
 * a prepare step came first.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IDigitalSignatureService}.
    /// </summary>
    class DigitalSignatureProprietaryService : IDigitalSignatureService, IService
    {
        /// <summary>
        /// Assigned only by the constructor, so every call of an instance goes through this one
        /// connection.
        /// </summary>
        private Connection dcc;

        public DigitalSignatureProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        /// <summary>
        /// This call takes and returns the same type, MSignatureData, so its result has the shape
        /// of a signature definition rather than an identifier like Sign's.
        /// </summary>
        public MSignatureData PrepareSign(MSignatureData definition_)
        {
            return API.DigitalSignature.PrepareSign(definition_, dcc);
        }

        public MCode Sign(MSignatureCreateData signData_)
        {
            return API.DigitalSignature.Sign(signData_, dcc);
        }

        public MSignatureBatchData PrepareSignBatch(MSignatureBatchData batchData_)
        {
            return API.DigitalSignature.PrepareSignBatch(batchData_, dcc);
        }

        /// <summary>
        /// Returns a list of codes, one per created signature, where Sign returns a single MCode.
        /// </summary>
        public IList<MCode> SignBatch(MSignatureBatchCreateData signBatchData_)
        {
            return API.DigitalSignature.SignBatch(signBatchData_, dcc);
        }

        public MCode AddSignature(MSignatureAddData signData_)
        {
            return API.DigitalSignature.AddSignature(signData_, dcc);
        }

        public MInteger Count(MSignatureSearchCriteria criteria_)
        {
            return API.DigitalSignature.Count(criteria_, dcc);
        }

        /// <summary>
        /// SearchIds returns only codes, while Search returns full MSignatureInfo records for the
        /// same criteria type.
        /// </summary>
        public IList<MCode> SearchIds(MSignatureSearchCriteria criteria_)
        {
            return API.DigitalSignature.SearchIds(criteria_, dcc);
        }

        public IList<MSignatureInfo> Search(MSignatureSearchCriteria criteria_)
        {
            return API.DigitalSignature.Search(criteria_, dcc);
        }

        public MSignatureInfo Load(MCode digitalsignature_)
        {
            return API.DigitalSignature.Load(digitalsignature_, dcc);
        }

        public MDocumentSignatureValidationInfo ValidateDocument(MDocumentSignatureValidationRequest validationRequest_)
        {
            return API.DigitalSignature.ValidateDocument(validationRequest_, dcc);
        }

        public void SynchronizeSignatures(MDocumentSignatureSynchronizationRequest synchronizationRequest_)
        {
            API.DigitalSignature.SynchronizeSignatures(synchronizationRequest_, dcc);
        }

        /// <summary>
        /// Unlike the other lookups, this one is keyed by an MString rather than an MCode.
        /// </summary>
        public BinaryData DownloadVisibleSignature(MString visiblesignature_)
        {
            return API.DigitalSignature.DownloadVisibleSignature(visiblesignature_, dcc);
        }

        public MSignatureValidationInfo Validate(MCode tmpthisinstance)
        {
            return API.DigitalSignature.Validate(tmpthisinstance, dcc);
        }

        public BinaryData Download(MCode tmpthisinstance)
        {
            return API.DigitalSignature.Download(tmpthisinstance, dcc);
        }

    }
}
