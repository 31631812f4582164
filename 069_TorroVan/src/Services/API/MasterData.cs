using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Types;

namespace TorroVan.Services.API {
    /// <summary>
    /// Resumen de MasterData
    /// </summary>
    public class MasterData {

        /// <summary>
        /// Only static members are provided. The private constructor blocks instantiation.
        /// </summary>
        private MasterData() {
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
        public static IList<MMasterDataInfo> Search(MMasterDataSearchCriteria criteria_, Connection connection_) {
            // The "info" format returns the detail list. The same endpoint with "count" returns
            // only the total.
            return connection_.SendGet<IList<MMasterDataInfo>>("/database/code({database})/masterdata",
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
        public static MInteger Count(MMasterDataSearchCriteria criteria_, Connection connection_) {
            // Same criteria as Search. Only the "format" value differs.
            return connection_.SendGet<MInteger>("/database/code({database})/masterdata",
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
        /// Creación simplificada de un diccionario de datos.
        /// </summary>
        /// <param name="data_">Parámetros necesarios.</param>
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static MCode Create(MMasterDataCreateData data_, Connection connection_) {
            // Multipart, so the dictionary file can be sent with its data. Returns the new code.
            return connection_.SendPostMultipart<MCode>("/database/code({database})/masterdata",
                new string[0],
                new IMessage[0],
                data_);
        }

        /// <summary>
        /// Carga de un objeto diccionario de datos a partir de su identificador.
        /// </summary>
        /// <param name="aiprocessing_">Objeto diccionario de datos a recuperar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static MMasterDataInfo Load(MCode aiprocessing_, Connection connection_) {
            // The placeholder here is "{aiprocessing}", and the names list uses that same word.
            // The template name and the list entry must match for the value to be substituted.
            return connection_.SendGet<MMasterDataInfo>("/database/code({database})/masterdata/code({aiprocessing})",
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
        /// Actualiza el objeto diccionario de datos con los datos informados.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos a modificar.</param>
        /// <param name="data_">Datos a actualizar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static void Update(MCode masterdata_, MMasterDataUpdateData data_, Connection connection_) {
            // "{masterdata}" is filled from the names and values pair. The payload is multipart.
            connection_.SendPostMultipart<object>("/database/code({database})/masterdata/code({masterdata})/update",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                data_);
        }

        /// <summary>
        /// Desactiva el objeto diccionario de datos con los datos informados.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos a desactivar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.DesactivateException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        public static void Desactivate(MCode masterdata_, Connection connection_) {
            // Null body: only the code in the path is sent. The "desactivate" path spelling must
            // be kept.
            connection_.SendPost<object>("/database/code({database})/masterdata/code({masterdata})/desactivate",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                null);
        }

        /// <summary>
        /// Reactiva el objeto diccionario de datos con los datos informados.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos a activar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.ActivateException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static void Reactivate(MCode masterdata_, Connection connection_) {
            // Reactivation with an empty body. It mirrors Desactivate.
            connection_.SendPost<object>("/database/code({database})/masterdata/code({masterdata})/reactivate",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                null);
        }

        /// <summary>
        /// Elimina el objeto diccionario de datos con los datos informados.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos a eliminar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static void Delete(MCode masterdata_, Connection connection_) {
            // DELETE with the path value only.
            connection_.SendDelete<object>("/database/code({database})/masterdata/code({masterdata})",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                });
        }

        /// <summary>
        /// Descarga el archivo del objeto diccionario de datos informado.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos asociado al archivo a descargar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static BinaryData Download(MCode masterdata_, Connection connection_) {
            // "/file" returns the source file of the dictionary. The compiled output comes from
            // "/compilefile".
            return connection_.SendGet<BinaryData>("/database/code({database})/masterdata/code({masterdata})/file",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                new string[0],
                new IMessage[0]);
        }

        /// <summary>
        /// Creación simplificada de compilado de un diccionario de datos.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos asociado.</param>
        /// <param name="data_">Parámetros necesarios.</param>
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static void CreateCompile(MCode masterdata_, MMasterDataCompileCreateData data_, Connection connection_) {
            // Posts compile data for an existing dictionary. Nothing is returned, so the compiled
            // result is fetched afterwards with DownloadCompile.
            connection_.SendPostMultipart<object>("/database/code({database})/masterdata/code({masterdata})/compile",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                data_);
        }

        /// <summary>
        /// Descarga el archivo compilado.
        /// </summary>
        /// <param name="masterdata_">Objeto diccionario de datos asociado al archivo a descargar.</param>
        /// <exception cref="TorroVan.Exceptions.NotFoundException" />
        /// <exception cref="TorroVan.Exceptions.AuthenticationException" />
        /// <exception cref="TorroVan.Exceptions.AuthorizationException" />
        /// <exception cref="TorroVan.Exceptions.ValidationException" />
        /// <exception cref="TorroVan.Exceptions.ConflictException" />
        /// <exception cref="TorroVan.Exceptions.HandledTechnicalException" />
        public static BinaryData DownloadCompile(MCode masterdata_, Connection connection_) {
            // Reads the output stored by CreateCompile from the "/compilefile" sub-path, which is
            // separate from the "/file" path.
            return connection_.SendGet<BinaryData>("/database/code({database})/masterdata/code({masterdata})/compilefile",
                new string[]{
                    "masterdata",
                },
                new IMessage[]{
                    masterdata_,
                },
                new string[0],
                new IMessage[0]);
        }
    }
}
