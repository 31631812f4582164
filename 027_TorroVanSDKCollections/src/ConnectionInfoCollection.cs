#region Using Directives

using TorroVan.SDK.EventHandling;
using TorroVan.SDK.ExceptionHandling;
using TorroVan.SDK.Extensions;
using TorroVan.SDK.Messages;
using TorroVan.SDK.Tools;

using System;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Serialization;

using System.Collections.Generic;
#endregion Using Directives

namespace TorroVan.SDK.Collections
{
    /// <summary>
    /// Collection of connections
    /// </summary>
    public class ConnectionInfoCollection : IContextCollection<ConnectionInfo, ConnectionInfo>
    {
        private string _key;
        private IList<ConnectionInfo> _Values;
        /// <summary>
        /// Machine-wide named mutex shared by every process and instance of this class, so that
        /// reads, migrations and writes of the configuration file do not interleave.
        /// </summary>
        private static readonly string CONFIG_FILE_MUTEX_NAME = "E388B14E-FC5D-4DC0-BBDF-D1BA30CCBFB7";
        private static readonly Mutex configFileMutex = new Mutex(false, CONFIG_FILE_MUTEX_NAME);

        /// <summary>
        /// Path d'accès au fichier de Configuration de l'application
        /// </summary>
        private string FileName
        {
            get
            {
                return ConnectionInfoCollection.LocalConfigurationFileName;
            }
        }
        /// <summary>
        /// Path d'accès au fichier de Configuration local de l'application
        /// </summary>
        /// <returns></returns>
        private static string LocalConfigurationFileName
        {
            get
            {
                // Resolves under the roaming application data folder, e.g.
                // ...\AppData\Roaming\TorroVan\configuration.xml; Load, Save and
                // FindConnectionInfoInLocalConfiguration all go through this path.
                return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TorroVan"), "configuration.xml");
            }
        }
        /// <summary>
        /// Path d'accès au fichier de Configuration de l'ancienne version de TorroVan
        /// </summary>
        private string Old74FileName
        {
            get
            {
                // Relative name inside isolated storage for the user and machine, built from the
                // collection key, e.g. key "abc" gives "abc.Connections.xml".
                return this._key + ".Connections.xml";
            }
        }
        /// <summary>
        /// Path d'accès au fichier de Configuration de l'ancienne version 7.3
        /// </summary>
        /// <returns></returns>
        private string Old73FileName
        {
            get
            {
                // Same folder as the current file but a different name; its presence, when the
                // current file is absent, selects the oldest migration path.
                return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TorroVan"), "config.xml");
            }
        }

        /// <summary>
        /// Dicte si le système doit, derrière chaque modification/création d'un élément de la collection, chercher à sauvegarder le dit élément dans le fichier xml local ou non.
        /// A passer à False si vous souhaiter créer/modifier beaucoup d'éléments de la collection - puis, ensuite , faire un Flush().
        /// True by default.
        /// </summary>
        public bool SaveAfterAdding
        {
            get;
            set;
        }

        /// <summary>
        /// Recuperer un element de la collection
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public ConnectionInfo this[string key]
        {
            get
            {
                if (key == null)
                    throw new ArgumentNullException("key");

                ConnectionInfo value;
                if (TryGetValue(key, out value))
                    return value;
                else throw new ConnectionInfoNotFoundException();
            }
        }

        /// <summary>
        /// Retourner les valeurs de la collection
        /// </summary>
        public IList<ConnectionInfo> Values
        {
            get { return _Values; }
        }

        /// <summary>
        /// Nombre d'elements de la collection
        /// </summary>
        public int Count
        {
            get { return _Values.Count; }
        }

        /// <summary>
        /// Constructeur de la classe
        /// </summary>
        /// <param name="key">clée unique de la collection</param>
        private ConnectionInfoCollection(string key)
        {
            if (string.IsNullOrEmpty(key))
                throw new ArgumentNullException("key");

            this._key = key;
            // New collections write to disk after every Add, Update and Remove until a caller
            // turns this off for batch changes.
            this.SaveAfterAdding = true;
        }

        /// <summary>
        /// Evenement une fois qu'un element est ajouté
        /// </summary>
        public event EventHandler<EventArgs<ConnectionInfo>> ItemAdded;

        /// <summary>
        /// Appelle l'evenement ajouter
        /// </summary>
        /// <param name="e">les param a passé</param>
        private void OnItemAdded(EventArgs<ConnectionInfo> e)
        {
            if (ItemAdded != null)
                ItemAdded(this, e);
        }

        /// <summary>
        /// Evenement une fois qu'un element est modifié
        /// </summary>
        public event EventHandler<EventArgs<ConnectionInfo>> ItemUpdated;

        /// <summary>
        /// Appelle l'evenement modfier
        /// </summary>
        /// <param name="e">les param a passé</param>
        private void OnItemUpdated(EventArgs<ConnectionInfo> e)
        {
            if (ItemUpdated != null)
                ItemUpdated(this, e);
        }

        /// <summary>
        /// Evenement une fois qu'un element est supprimé
        /// </summary>
        public event EventHandler<EventArgs<string>> ItemRemoved;

        /// <summary>
        /// Appelle l'evenement supprimer
        /// </summary>
        /// <param name="e">les param a passé</param>
        private void OnItemRemoved(EventArgs<string> e)
        {
            if (ItemRemoved != null)
                ItemRemoved(this, e);
        }

        /// <summary>
        /// Définit la dernière connexion effectuée par l'utilisateur
        /// </summary>
        /// <param name="key"></param>
        public void SetLastConnection(string key)
        {
            // Clears the flag on every other entry, so at most one connection is marked as last
            // used; a key that matches nothing clears them all.
            foreach (ConnectionInfo c in _Values)
            {
                if (c._id.Equals(key))
                    c.LastConnection = true;
                else
                    c.LastConnection = false;
            }

            // Persists at once, whatever SaveAfterAdding says.
            Save();
        }

        /// <summary>
        /// Retourne la dernière connexion effectuée par l'utilisateur
        /// </summary>
        /// <returns></returns>
        public ConnectionInfo GetLastConnection()
        {
            ConnectionInfo lastConnection = null;

            try
            {
                // First throws when no entry is flagged or the list is null, and the empty catch
                // turns that into a null result.
                lastConnection = _Values.First(s => s.LastConnection == true);
            }
            catch (Exception)
            {
            }

            return lastConnection;
        }

        /// <summary>
        /// Définit la connexion à effectuer au lancement de l'application
        /// </summary>
        /// <param name="key"></param>
        public void SetStartupConnection(string key)
        {
            // Same single-flag rule as SetLastConnection, applied to ConnectOnStartup.
            foreach (ConnectionInfo c in _Values)
            {
                if (c._id.Equals(key))
                    c.ConnectOnStartup = true;
                else
                    c.ConnectOnStartup = false;
            }

            Save();
        }

        /// <summary>
        /// Retourne la connexion à effectuer au lancement de l'application ou null s'il n'y a pas de connexions ou si aucune d'entre par elles n'est paramètrée pour être la connexion de démarrage de l'application
        /// </summary>
        /// <returns></returns>
        public ConnectionInfo GetStartupConnection()
        {
            ConnectionInfo startupConnection = null;

            // Guards against a collection that Flush has set to null.
            if (_Values != null)
                startupConnection = _Values.FirstOrDefault(s => s.ConnectOnStartup == true);

            return startupConnection;
        }

        /// <summary>
        /// Sauvegarde la Collection con ConnectionInfo dans son fichier de sauvegarde xml
        /// </summary>
        public void Save()
        {
            bool hasWaitedOneMutex = false;            
            // Takes the shared file mutex; the out flag tells whether it must be released at the
            // end, so nested calls from Load do not release a lock that Load still holds.
            configFileMutex.CustomAllocateMutex(out hasWaitedOneMutex);
            try
            {
                // The TorroVan folder may not exist on first run; File.CreateText would fail without
                // it.
                if (!Directory.Exists(Path.GetDirectoryName(FileName)))
                    Directory.CreateDirectory(Path.GetDirectoryName(FileName));

                XmlSerializer ser = new XmlSerializer(_Values.GetType());
                // CreateText truncates the existing file, so the whole list is rewritten every time.
                // The writer and the mutex are released even when writing throws.
                using (StreamWriter writer = File.CreateText(FileName))
                {
                    ser.Serialize(writer, _Values);
                    writer.Flush();
                    writer.Close();
                }
            }
            finally
            {
                if (!hasWaitedOneMutex)
                {
                    configFileMutex.CustomReleaseMutex();
                }
            }
        }

        
        /// <summary>
        /// Méthode qui charge la collection à partir du fichier de configuration de l'utilisateur
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static ConnectionInfoCollection Load(string key)
        {
            var txtContent = string.Empty;
            var collection = new ConnectionInfoCollection(key);
            
            // check s'il est necessaire de migrer
            var storageHelper = IsolateStorageHelper.GetByUserAndMachine();

            // Holds the file mutex for the whole migration, clean-up and reload, so no other
            // process sees a half-migrated file.
            bool hasWaitedOneMutex = false;
            configFileMutex.CustomAllocateMutex(out hasWaitedOneMutex);
            try
            {

            // En cas de manque du fichier Configuration.xml pour la version 7.5.x
            if (!File.Exists(collection.FileName))
            {
                // si l'ancien fichier pour TorroVan existe
                // --> migration de l'ancien fichier de conf à la nouvelle version
                if (storageHelper.FileExists(collection.Old74FileName))
                {
                    // déplacement du fichier de config dans isostorage vers TorroVan\configuration.xml
                    if (!File.Exists(collection.FileName))
                    {
                        // Copies the isolated-storage file verbatim; the SSO-tag rewrite further
                        // down converts its content.
                        var fileStream = storageHelper.OpenFile(collection.Old74FileName);
                        StreamReader reader = new StreamReader(fileStream);
                        string txt = reader.ReadToEnd();
                        Directory.CreateDirectory(Path.GetDirectoryName(collection.FileName));
                        File.WriteAllText(collection.FileName, txt);
                        reader.Close();
                        fileStream.Close();
                        reader.Dispose();
                        fileStream.Dispose();
                    }

                    // Renaming rather than deleting keeps the old file, and also stops this
                    // migration from running again.
                    storageHelper.RenameFile(collection.Old74FileName, collection.Old74FileName + ".old");
                }
                // si le fichier de conf pour la version 7.3 existe
                else if (File.Exists(collection.Old73FileName))
                {
                    // The list is set before the loop so that the Save at the end of this branch
                    // has something to serialize, even when no servers are found.
                    collection._Values = new List<ConnectionInfo>();
                    try
                    {
                        var Servers = Configuration73.GetServer();
                        if (Servers != null && Servers.Count > 0)
                        {
                            foreach (var server in Servers)
                            {
                                ConnectionInfo connection = new ConnectionInfo();

                                // migrate values from 7.3 to 7.5.2
                                connection.ServerUrl = new Uri(server.Name).ToString();
                                connection.Mode = server.SSO ? ConnectionMode.Spnego : ConnectionMode.Normal;
                                connection.DatabaseName = server.Database;
                                connection.LocalConfig = server.LocalConfig;

                                // add items from old configuration
                                connection.Version = ConvertFrom73(server.Office.DefaultActions.Version.Value);
                                connection.Reserve = ConvertFrom73(server.Office.DefaultActions.Reserve.Value);
                                connection.MailFormat = ConvertFrom73(server.Office.DefaultActions.Format.Value);
                                connection.Unreserve = ConvertFrom73(server.Office.DefaultActions.Unreserve.Value);
                                connection.Attachment = ConvertFrom73(server.Office.DefaultActions.Attach.Value);
                                connection.AttachmentIndex = ConvertFrom73(server.Office.DefaultActions.AttachIndex.Value);
                                collection._Values.Add(connection);
                            }
                            // The old file is renamed only after every server converts; an
                            // exception earlier leaves it in place so the next Load tries again.
                            File.Move(collection.Old73FileName, collection.Old73FileName + ".old");
                        }
                        // Writes the migrated list so the clean-up below finds the current file.
                        collection.Save();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            // Gestion anciens fichiers de config
            if (File.Exists(collection.FileName))
            {
                // lecture fichier sauvegardé
                IList<ConnectionInfo> values = new List<ConnectionInfo>();

                var fileStream_OldFormat = File.Open(collection.FileName, FileMode.Open);
                var sr_OldFormat = new StreamReader(fileStream_OldFormat);
                txtContent = sr_OldFormat.ReadToEnd();
                // Older files stored a boolean SSO element; this maps true to Spnego and false to
                // Normal, matching the 7.3 migration rule.
                txtContent = txtContent.Replace("<SSO>true</SSO>", "<Mode>Spnego</Mode>").Replace("<SSO>false</SSO>", "<Mode>Normal</Mode>");
                sr_OldFormat.Close();
                fileStream_OldFormat.Close();
                sr_OldFormat.Dispose();
                fileStream_OldFormat.Dispose();

                //désérialiser la valeur récupérée
                values = SerializationHelper.DeserializeStringToObject<List<ConnectionInfo>>(txtContent);
                // A null result from the deserializer gives an empty list. An empty file list
                // skips the clean-up and is left untouched.
                if (values == null)
                {
                    collection._Values = new List<ConnectionInfo>();
                }
                else if (values.Count > 0)
                {
                    IList<ConnectionInfo> valueFilter = new List<ConnectionInfo>();

                    foreach (ConnectionInfo connex in values)
                    {
                        // A trailing slash is trimmed, but the entry is kept only when no other
                        // entry already has the trimmed URL with the same database. Otherwise it
                        // is dropped as a duplicate.
                        if (connex.ServerUrl.EndsWith("/"))
                        {
                            String server = connex.ServerUrl.Remove(connex.ServerUrl.Length - 1, 1);

                            // URL comparison ignores case, the database name comparison does not;
                            // an entry also needs an absolute URL and a database name to survive.
                            if (!values.Any(c => (string.Compare(c.ServerUrl, server, true, CultureInfo.InvariantCulture) == 0)
                                                                                    && (string.Compare(c.DatabaseName, connex.DatabaseName, false, CultureInfo.InvariantCulture) == 0))
                                && System.Uri.IsWellFormedUriString(server, System.UriKind.Absolute) && !string.IsNullOrEmpty(connex.DatabaseName))
                            {
                                connex.ServerUrl = new Uri(server).ToString();
                                valueFilter.Add(connex);
                            }
                        }

                        else if (System.Uri.IsWellFormedUriString(connex.ServerUrl, System.UriKind.Absolute) && !string.IsNullOrEmpty(connex.DatabaseName))
                        {
                            connex.ServerUrl = new Uri(connex.ServerUrl).ToString();
                            valueFilter.Add(connex);
                        }
                    }

                    // Entries that fail the checks are removed from the file for good by the Save
                    // that follows.
                    collection._Values = valueFilter;
                    collection.Save();
                }
            }

            // Si le fichier de sauvegarde de la collection existe alors
            if (File.Exists(collection.FileName))
            {
                // Faire la lecture du fichier
                var fileStream = File.Open(collection.FileName, FileMode.Open);
                var sr = new StreamReader(fileStream);
                txtContent = sr.ReadToEnd();
                sr.Close();
                fileStream.Close();
                sr.Dispose();
                fileStream.Dispose();

                // désérialiser
                collection._Values = SerializationHelper.DeserializeStringToObject<List<ConnectionInfo>>(txtContent) ?? new List<ConnectionInfo>();
            }
            // sinon créer une collection vide
            else
            {
                collection._Values = new List<ConnectionInfo>();
            }

            }
            finally
            {
                // Released only when this call acquired the mutex, also when an exception occurs above.
                if (!hasWaitedOneMutex)
                {
                    configFileMutex.CustomReleaseMutex();
                }
            }

            return collection;
        }
        
        /// <summary>
        /// Méthode qui permet de rechercher un ConnectionInfo spécifique dans le fichier de configuration local
        /// </summary>
        /// <param name="url"></param>
        /// <param name="database"></param>
        /// <returns></returns>
        public static ConnectionInfo FindConnectionInfoInLocalConfiguration(string url, string database)
        {
            if (url == null)
                throw new ArgumentNullException("url");

            if (database == null)
                throw new ArgumentNullException("database");

            // Unreachable for null because of the check above; catches only the empty string.
            if (string.IsNullOrEmpty(url))
                return null;

            if (url.EndsWith("/"))
                url = url.Substring(0, url.Length - 1);

            ConnectionInfo conn = null;

            // Si le fichier de sauvegarde de la collection existe alors
            if (File.Exists(ConnectionInfoCollection.LocalConfigurationFileName))
            {
                // Faire la lecture du fichier
                var value = string.Empty;

                // Reads without the shared mutex, so it can overlap a concurrent Save.
                using (var fileStream = File.Open(ConnectionInfoCollection.LocalConfigurationFileName, FileMode.Open))
                {
                    using (var sr = new StreamReader(fileStream))
                    {
                        value = sr.ReadToEnd();
                    }
                }
                
                // désérialiser
                if (!string.IsNullOrEmpty(value))
                {
                    List<ConnectionInfo> Values = SerializationHelper.DeserializeStringToObject<List<ConnectionInfo>>(value);
                    // URL compared without case, database name with case, as in the Load clean-up.
                    conn = Values.FirstOrDefault(c => (string.Compare(c.ServerUrl.EndsWith("/") ? c.ServerUrl.Substring(0, c.ServerUrl.Length - 1) : c.ServerUrl, url, true, CultureInfo.InvariantCulture) == 0) && (string.Compare(c.DatabaseName, database, false, CultureInfo.InvariantCulture) == 0));
                }
            }

            return conn;
        }


        #region Extended

        /// <summary>
        /// Verifier si un element existe dans la collection
        /// </summary>
        /// <param name="key">Nom de l'element a chercher</param>
        /// <returns></returns>
        public bool TryGetValue(string key, out ConnectionInfo value)
        {
            if (string.IsNullOrEmpty(key))
                throw new ArgumentNullException("key");

            // par défaut la valeur est null
            value = null;

            // recherche de connexion par ID
            foreach (var conn in this._Values)
            {
                if (conn.ID == key)
                {
                    // recupere le compte
                    value = conn;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Verifier si un element existe dans la collection
        /// </summary>
        /// <param name="serverAddress">Adresse du serveur</param>
        /// <param name="databaseName">Nom de la base</param>
        /// <returns></returns>
        public bool TryGetValue(string serverAddress, string databaseName, out ConnectionInfo value)
        {
            if (string.IsNullOrEmpty(serverAddress))
                throw new ArgumentNullException("serverAddress");

            if (string.IsNullOrEmpty(databaseName))
                throw new ArgumentNullException("databaseName");

            // par défaut la valeur est null
            value = null;

            var destCon = this._Values.Where(conn => (conn.ServerUrl.ToLower().Equals(serverAddress.ToLower())
                                                        || conn.ServerUrl.ToLower().Equals(serverAddress.ToLower().Insert(serverAddress.Length, "/"))
                                                        || conn.ServerUrl.Insert(conn.ServerUrl.Length, "/").ToLower().Equals(serverAddress.ToLower()))
                                                    && conn.DatabaseName.ToLower().Equals(databaseName.ToLower()));

            if (destCon.Count() > 0)
            {
                value = destCon.First();
                return true;
            }

            return false;
        }

        /// <summary>
        /// Verifier si un element existe dans la collection
        /// </summary>
        /// <param name="SessionRef">la session que l'on cherche</param>
        /// <returns></returns>
        public bool TryGetValue(Session SessionRef, out ConnectionInfo value)
        {
            if (SessionRef == null || SessionRef.Database == null || SessionRef.Database.Server == null)
            {
                value = null;
                return false;
            }
            // Uses the server URL text as given; the slash-tolerant match above absorbs the
            // difference.
            return this.TryGetValue(SessionRef.Database.Server.Url.ToString(), SessionRef.Database.Name, out value);
        }

        /// <summary>
        /// Verifier si une clée est présente dans la collection
        /// </summary>
        /// <param name="key">Nom de la clée a chercher</param>
        /// <returns></returns>
        public bool ContainsKey(string key)
        {
            if (string.IsNullOrEmpty(key))
                throw new ArgumentNullException("key");

            if (this._Values.Where(conn => conn.ID == key).Count() > 0)
                return true;

            return false;
        }

        /// <summary>
        /// Verifier si une connexion serveur/base est présente dans la collection
        /// </summary>
        /// <param name="serverUrl">Adresse du serveur</param>
        /// <param name="databaseName">Nom de la base</param>
        /// <returns></returns>
        public bool ContainsConnection(string serverUrl, string databaseName)
        {
            if (string.IsNullOrEmpty(serverUrl))
                throw new ArgumentNullException("serverUrl");

            if (string.IsNullOrEmpty(databaseName))
                throw new ArgumentNullException("databaseName");

            // Same matching rule as the three-argument TryGetValue, so Add refuses a duplicate
            // that only differs by case or trailing slash.
            if (this._Values.Where(conn => (conn.ServerUrl.ToLower().Equals(serverUrl.ToLower())
                                                    || conn.ServerUrl.ToLower().Equals(serverUrl.ToLower().Insert(serverUrl.Length, "/"))
                                                    || conn.ServerUrl.Insert(conn.ServerUrl.Length, "/").ToLower().Equals(serverUrl.ToLower()))
                                                && conn.DatabaseName.ToLower().Equals(databaseName.ToLower())).Count() > 0)
                return true;

            return false;
        }

        /// <summary>
        /// Recuperer l'index d'un element a l'aide de la clée
        /// </summary>
        /// <param name="key">clée en question</param>
        /// <returns></returns>
        public int IndexOf(string key)
        {
            if (string.IsNullOrEmpty(key))
                throw new ArgumentNullException("key");

            for (int i = 0; i < _Values.Count; i++)
            {
                if (this.Values[i].ID == key)
                    return i;
            }

            // Throws rather than returning -1; Update relies on this falling into its catch.
            throw new ItemNotFoundException();
        }

        /// <summary>
        /// Recuperer l'index d'un element a l'aide de la valeur
        /// </summary>
        /// <param name="value">valeur en question</param>
        /// <returns></returns>
        public int IndexOf(ConnectionInfo value)
        {
            if (value == null)
                throw new ArgumentNullException("value");

            for (int i = 0; i < _Values.Count; i++)
            {
                if (this.Values[i].ID == value.ID)
                    return i;
            }

            throw new ItemNotFoundException();
        }

        /// <summary>
        /// Ajouter un element a la collection
        /// </summary>
        /// <param name="newServerUrl">Server ou on se connecte</param>
        /// <param name="newDatabaseName">la base que l'on va consulter / modifier</param>
        /// <param name="mode">le mode de connexion</param>
        /// <param name="connectOnStartup">si la connexion doit être ouverte au démarrage</param>
        /// <returns></returns>
        public bool Add(string newServerUrl, string newDatabaseName, ConnectionMode mode, bool connectOnStartup)
        {
            ConnectionInfo newConnection = new ConnectionInfo
            {
                ServerUrl = new Uri(newServerUrl).ToString(),
                DatabaseName = newDatabaseName,
                Mode = mode,
                ConnectOnStartup = connectOnStartup
            };

            return this.Add(newConnection);
        }

        /// <summary>
        /// Ajouter un element a la collection
        /// </summary>
        /// <param name="value">l'objet a ajouter</param>
        /// <returns></returns>
        public bool Add(ConnectionInfo value)
        {
            if (value == null)
                throw new ArgumentNullException("value");

            // Duplicate ID or duplicate server/database pair throws, instead of returning false
            // like other failures.
            if (this.ContainsKey(value.ID))
                throw new ItemAlreadyExistsInCollectionException("ConnectionInfo ID already in the collection");

            if (this.ContainsConnection(value.ServerUrl, value.DatabaseName))
                throw new ItemAlreadyExistsInCollectionException("ConnectionInfo pair server url/database name already in the collection");

            try
            {
                this._Values.Add(value);
                if (this.SaveAfterAdding)
                    this.Save();

                // The event fires only after the save succeeds; a failing save returns false but
                // leaves the item in memory.
                this.OnItemAdded(new EventArgs<ConnectionInfo>(value));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Modifier un element de la collection
        /// </summary>
        /// <param name="value">l'objet modifier</param>
        /// <returns></returns>
        public bool Update(ConnectionInfo value)
        {
            try
            {
                int index = this.IndexOf(value);
                // Replaces the entry by identity of ID, so a changed URL or database is not
                // checked against duplicates.
                this._Values[index] = value;

                if (this.SaveAfterAdding)
                    this.Save();

                this.OnItemUpdated(new EventArgs<ConnectionInfo>(value));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Effectuer une suppression dans la collection
        /// </summary>
        /// <param name="key">le nom qui designe l'objet a supprimer</param>
        /// <returns></returns>
        public bool Remove(string key)
        {
            // Outside the try, so an unknown key throws ItemNotFoundException instead of returning
            // false.
            int index = this.IndexOf(key);
            try
            {
                this._Values.RemoveAt(index);

                if (this.SaveAfterAdding)
                    this.Save();

                OnItemRemoved(new EventArgs<string>(key));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Videre la collection en mémoire
        /// </summary>
        public void Flush()
        {
            if (this._Values != null)
            {
                this._Values.Clear();
                // After this, most members throw on the null list until Load builds a new
                // collection.
                this._Values = null;
            }
        }

        #endregion

        #region Function

        /// <summary>
        /// Conversion entre les enum 7.3 et 8.0 des versions par défaut
        /// </summary>
        /// <param name="version"></param>
        /// <returns></returns>
        private static VersionOptions ConvertFrom73(Enum73Versions version)
        {
            // Unlisted 7.3 values fall back to Ask.
            switch (version)
            {
                //Ask à l'utilisateur
                case Enum73Versions.a:
                    return VersionOptions.Ask;

                //Joindre la version
                case Enum73Versions.i:
                    return VersionOptions.Minor;

                //joindre la version majeur
                case Enum73Versions.j:
                    return VersionOptions.Major;

                //Joindre la version de la branche
                case Enum73Versions.b:
                    return VersionOptions.Branch;

                //joindre la version de la dernière version du document
                case Enum73Versions.r:
                    return VersionOptions.Root;

                case Enum73Versions.t:
                    return VersionOptions.Translation;
                default:
                    return VersionOptions.Ask;
            }
        }

        /// <summary>
        /// Conversion entre les enum 7.3 et 8.0 des options standard par défaut
        /// </summary>
        /// <param name="standard"></param>
        /// <returns></returns>
        private static StandardOptions ConvertFrom73(Enum73Standard standard)
        {
            // Unlisted values fall back to Ask.
            switch (standard)
            {
                //Ask à l'utilisateur
                case Enum73Standard.a:
                    return StandardOptions.Ask;

                case Enum73Standard.y:
                    return StandardOptions.Yes;

                case Enum73Standard.n:
                    return StandardOptions.No;

                default:
                    return StandardOptions.Ask;
            }
        }

        /// <summary>
        /// Conversion entre les enum 7.3 et 8.0 des formats de mail par défaut
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private static MailFormatOptions ConvertFrom73(Enum73MailFormatMessage message)
        {
            // Unlisted values fall back to Ask.
            switch (message)
            {
                //Ask à l'utilisateur
                case Enum73MailFormatMessage.a:
                    return MailFormatOptions.Ask;

                case Enum73MailFormatMessage.m:
                    return MailFormatOptions.Msg;

                case Enum73MailFormatMessage.e:
                    return MailFormatOptions.Eml;

                case Enum73MailFormatMessage.b:
                    return MailFormatOptions.Body;

                case Enum73MailFormatMessage.s:
                    return MailFormatOptions.Split;

                default:
                    return MailFormatOptions.Ask;
            }
        }
        #endregion
    }
}
