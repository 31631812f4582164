/*
 * Reads and writes the S3 storage engine configuration through IStorageEngineS3Service by calling
 * the static API.StorageEngineS3 operations with the connection stored at construction. Neither
 * call takes an identifying code, so the configuration is loaded whole and stored whole.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IStorageEngineS3Service}.
    /// </summary>
    class StorageEngineS3ProprietaryService : IStorageEngineS3Service, IService
    {
        /// <summary>
        /// Set only in the constructor and passed to both configuration calls.
        /// </summary>
        private Connection dcc;

        public StorageEngineS3ProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MS3Configuration LoadConfiguration()
        {
            return API.StorageEngineS3.LoadConfiguration(dcc);
        }

        public void StoreConfiguration(MS3Configuration configuration_)
        {
            API.StorageEngineS3.StoreConfiguration(configuration_, dcc);
        }

    }
}
