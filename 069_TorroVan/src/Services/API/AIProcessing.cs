using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Types;

namespace TorroVan.Services.API {
	/// <summary>
	/// Resumen de AIProcessing
	/// </summary>
	public class AIProcessing {
		
		/// <summary>
		/// Only static members are provided. The private constructor blocks instantiation.
		/// </summary>
		private AIProcessing() {
		}

		/// <summary>
		/// Búsqueda según criterio.
		/// </summary>
		/// <param name="criteria_">Criterio de búsqueda.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static IList<MAIProcessingXSInfo> Search(MAIProcessingSearchCriteria criteria_, Connection connection_) {
			// One endpoint serves search and count. The "format" query value chooses the shape of
			// the reply: "info" returns the detail list.
			return connection_.SendGet<IList<MAIProcessingXSInfo>>("/database/code({database})/aiprocessing",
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
		/// Búsqueda según criterio.
		/// </summary>
		/// <param name="criteria_">Criterio de búsqueda.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MInteger Count(MAIProcessingSearchCriteria criteria_, Connection connection_) {
			// Same endpoint and criteria as Search. The "count" format returns only the number of
			// matches.
			return connection_.SendGet<MInteger>("/database/code({database})/aiprocessing",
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
		/// Creación simplificada de un objeto BRAROZO Node.
		/// </summary>
		/// <param name="data_">Parámetros necesarios.</param>
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MCode Create(MAIProcessingXSCreateData data_, Connection connection_) {
			// Sent as multipart so the data object can carry a file with it.
			return connection_.SendPostMultipart<MCode>("/database/code({database})/aiprocessing",
				new string[0],
				new IMessage[0],
				data_);
		}

		/// <summary>
		/// Carga de un objeto BRAROZO Node a partir de su identificador.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node a recuperar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static MAIProcessingXSInfo Load(MCode aiprocessing_, Connection connection_) {
			// "{database}" is not in the names list, so Connection is expected to fill it itself.
			// "{aiprocessing}" is filled from the matching entry in the values list.
			return connection_.SendGet<MAIProcessingXSInfo>("/database/code({database})/aiprocessing/code({aiprocessing})",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				},
				new string[0],
				new IMessage[0]);
		}

		/// <summary>
		/// Actualiza el objeto BRAROZO Node con los datos informados.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node a modificar.</param>
		/// <param name="data_">Datos a actualizar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static void Update(MCode aiprocessing_ ,MAIProcessingXSUpdateData data_, Connection connection_) {
			// Updates go through POST to the "/update" sub-path, not PUT. The payload is
			// multipart.
			connection_.SendPostMultipart<object>("/database/code({database})/aiprocessing/code({aiprocessing})/update",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				},
				data_);
		}

		/// <summary>
		/// Desactiva el objeto BRAROZO Node con los datos informados.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node a desactivar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.DesactivateException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		public static void Desactivate(MCode aiprocessing_, Connection connection_) {
			// Null body: the code in the path is all the server receives. "desactivate" is the
			// spelling of the server path and must be kept.
			connection_.SendPost<object>("/database/code({database})/aiprocessing/code({aiprocessing})/desactivate",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				},
				null);
		}

		/// <summary>
		/// Reactiva el objeto BRAROZO Node con los datos informados.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node a activar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.ActivateException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static void Reactivate(MCode aiprocessing_, Connection connection_) {
			// Reactivation mirrors Desactivate, with an empty body and only the path changed.
			connection_.SendPost<object>("/database/code({database})/aiprocessing/code({aiprocessing})/reactivate",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				},
				null);
		}

		/// <summary>
		/// Elimina el objeto BRAROZO Node con los datos informados.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node a eliminar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static void Delete(MCode aiprocessing_, Connection connection_) {
			// DELETE carries no query or body, only the path value.
			connection_.SendDelete<object>("/database/code({database})/aiprocessing/code({aiprocessing})",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				});
		}

		/// <summary>
		/// Descarga el archivo del objeto BRAROZO Node informado.
		/// </summary>
		/// <param name="aiprocessing_">Objeto BRAROZO Node asociado al archivo a descargar.</param>
		/// <exception cref="TorroVan.Exceptions.NotFoundException" />
		/// <exception cref="TorroVan.Exceptions.AuthenticationException" />
		/// <exception cref="TorroVan.Exceptions.AuthorizationException" />
		/// <exception cref="TorroVan.Exceptions.ValidationException" />
		/// <exception cref="TorroVan.Exceptions.ConflictException" />
		/// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
		public static BinaryData Download(MCode aiprocessing_, Connection connection_) {
			// Returns the stored file as BinaryData through a GET on the "/file" sub-path.
			return connection_.SendGet<BinaryData>("/database/code({database})/aiprocessing/code({aiprocessing})/file",
				new string[]{
					"aiprocessing",
				},
				new IMessage[]{
					aiprocessing_,
				},
				new string[0],
				new IMessage[0]);
		}
	}
}
