using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Types;
using System.Collections;

namespace TorroVan.Services.API {
	/// <summary>
	/// Resumen de DigitalSignature
	/// </summary>
	public class DigitalSignature {
		
		/// <summary>
		/// Only static members are provided. The private constructor blocks instantiation.
		/// </summary>
		private DigitalSignature() {
		}

		/// <summary>
		/// Prepara la firma de un objeto BRAROZO.
		/// </summary>
		/// <param name="definition_">Datos firma.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MSignatureData PrepareSign(MSignatureData definition_, Connection connection_) {
			// The first step of signing. The returned MSignatureData comes from the server and is
			// meant for the later signing calls. Sent as a plain POST, not multipart.
			return connection_.SendPost<MSignatureData>("/database/code({database})/digitalsignature/preparesign",
				new string[0],
				new IMessage[0],
				definition_);
		}

		/// <summary>
		/// Proceso de firma de un objeto BRAROZO.
		/// </summary>
		/// <param name="signData_">Datos de la firma.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MCode Sign(MSignatureCreateData signData_, Connection connection_) {
			// Multipart, so the signature data can travel with binary content. Returns the code of
			// the new signature.
			return connection_.SendPostMultipart<MCode>("/database/code({database})/digitalsignature",
				new string[0],
				new IMessage[0],
				signData_);
		}

		/// <summary>
		/// Prepara la firma de los objetos que conforman el batch BRAROZO.
		/// </summary>
		/// <param name="batchData_">Datos del batch.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static MSignatureBatchData PrepareSignBatch(MSignatureBatchData batchData_, Connection connection_) {
            // Unlike PrepareSign, this batch variant is sent as multipart.
            return connection_.SendPostMultipart<MSignatureBatchData>("/database/code({database})/digitalsignature/preparesignbatch",
                new string[0],
                new IMessage[0],
                batchData_);
        }

		/// <summary>
		/// Firma de múltiples elementos BRAROZO.
		/// </summary>
		/// <param name="signBatchData_">Datos firma.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static IList<MCode> SignBatch(MSignatureBatchCreateData signBatchData_, Connection connection_) {
			// Returns one code per signed element in the server's reply order.
			return connection_.SendPostMultipart<IList<MCode>>("/database/code({database})/digitalsignature/signbatch",
				new string[0],
				new IMessage[0],
				signBatchData_);
		}

		/// <summary>
		/// Añade una firma a un objeto BRAROZO.
		/// </summary>
		/// <param name="signData_">Datos de la firma.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MCode AddSignature(MSignatureAddData signData_, Connection connection_) {
			// Adds a signature to an existing signed object through the "/add" sub-path. Also
			// multipart.
			return connection_.SendPostMultipart<MCode>("/database/code({database})/digitalsignature/add",
				new string[0],
				new IMessage[0],
				signData_);
		}

		/// <summary>
		/// Cuenta de firmas según criterio.
		/// </summary>
		/// <param name="criteria_">Criterio de búsqueda.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MInteger Count(MSignatureSearchCriteria criteria_, Connection connection_) {
			// Count, SearchIds and Search share one endpoint and differ only in the "format"
			// value: "count", "code" or "info".
			return connection_.SendGet<MInteger>("/database/code({database})/digitalsignature",
				new string[0],
				new IMessage[0],
				new string[] {
					"format",
					"criteria"
				},
				new IMessage[] {
					new MCode("count"),
					criteria_
				});
		}

		/// <summary>
		/// Búsqueda de firmas según criterio.
		/// </summary>
		/// <param name="criteria_">Criterio de búsqueda.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static IList<MCode> SearchIds(MSignatureSearchCriteria criteria_, Connection connection_) {
			// The "code" format returns just the signature codes. This is lighter than the "info"
			// list.
			return connection_.SendGet<IList<MCode>>("/database/code({database})/digitalsignature",
				new string[0],
				new IMessage[0],
				new string[] {
					"format",
					"criteria"
				},
				new IMessage[] {
					new MCode("code"),
					criteria_
				});
		}

		/// <summary>
		/// Búsqueda de firmas según criterio.
		/// </summary>
		/// <param name="criteria_">Criterio de búsqueda.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static IList<MSignatureInfo> Search(MSignatureSearchCriteria criteria_, Connection connection_) {
			// The "info" format returns full signature details for each match.
			return connection_.SendGet<IList<MSignatureInfo>>("/database/code({database})/digitalsignature",
				new string[0],
				new IMessage[0],
				new string[] {
					"format",
					"criteria"
				},
				new IMessage[] {
					new MCode("info"),
					criteria_
				});
		}

		/// <summary>
		/// Carga de la información de una firma a partir de su identificador.
		/// </summary>
		/// <param name="digitalsignature_">Firma a recuperar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MSignatureInfo Load(MCode digitalsignature_, Connection connection_) {
			// "{digitalsignature}" in the template must match the name given in the names list.
			return connection_.SendGet<MSignatureInfo>("/database/code({database})/digitalsignature/code({digitalsignature})",
				new string[]{
					"digitalsignature",
				},
				new IMessage[]{
					digitalsignature_,
				},
				new string[0],
				new IMessage[0]);
		}

		/// <summary>
		/// Valida documentos firmados.
		/// </summary>
		/// <param name="validationRequest_">Documentos firmados.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MDocumentSignatureValidationInfo ValidateDocument(MDocumentSignatureValidationRequest validationRequest_, Connection connection_) {
			// Validation is a POST because the request carries the signed documents in the body.
			return connection_.SendPost<MDocumentSignatureValidationInfo>("/database/code({database})/digitalsignature/validatedocument",
				new string[0],
				new IMessage[0],
				validationRequest_);
		}

		/// <summary>
		/// Sincronización de los campos descriptores de las firmas de un documento, con la informacion indicada externamente.
		/// </summary>
		/// <param name="synchronizationRequest_">Petición.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static void SynchronizeSignatures(MDocumentSignatureSynchronizationRequest synchronizationRequest_, Connection connection_) {
			// Nothing is returned. Success is shown only by the absence of an exception.
			connection_.SendPost<object>("/database/code({database})/digitalsignature/synchronize",
				new string[0],
				new IMessage[0],
				synchronizationRequest_);
		}

		/// <summary>
		/// Descarga la imagen visible de una firma.
		/// </summary>
		/// <param name="visiblesignature_">Identificador de la imagen visible asociada a la firma.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static BinaryData DownloadVisibleSignature(MString visiblesignature_, Connection connection_) {
			// Takes an MString, not an MCode, as the identifier of the visible signature image.
			return connection_.SendGet<BinaryData>("/database/code({database})/digitalsignature/visiblesignature/code({visiblesignature})",
				new string[]{
					"visiblesignature",
				},
				new IMessage[]{
					visiblesignature_,
				},
				new string[0],
				new IMessage[0]);
		}

		/// <summary>
		/// Valida la firma.
		/// </summary>
		/// <param name="digitalsignature_">Firma a validar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MSignatureValidationInfo Validate(MCode digitalsignature_, Connection connection_) {
			// Validates a stored signature through a GET and returns the validation details.
			return connection_.SendGet<MSignatureValidationInfo>("/database/code({database})/digitalsignature/code({digitalsignature})/validate",
				new string[]{
					"digitalsignature",
				},
				new IMessage[]{
					digitalsignature_,
				},
				new string[0],
				new IMessage[0]);
		}

		/// <summary>
		/// Descarga el archivo almacenado en la firma.
		/// </summary>
		/// <param name="digitalsignature_">Firma a recuperar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static BinaryData Download(MCode digitalsignature_, Connection connection_)
		{
			// Downloads the file stored with the signature from the "/file" sub-path.
			return connection_.SendGet<BinaryData>("/database/code({database})/digitalsignature/code({digitalsignature})/file",
				new string[]{
					"digitalsignature",
				},
				new IMessage[]{
					digitalsignature_,
				},
				new string[0],
				new IMessage[0]);
		}
	}
}
