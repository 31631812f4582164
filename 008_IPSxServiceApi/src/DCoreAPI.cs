using System;
using System.Collections.Generic;
using System.Linq;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCore.Interop;
using Zendelor.MSVBVM60.Interop;
using IPSxCore;
using IDRSNET;
using System.ServiceProcess;
using System.IO;
using System.ComponentModel;
using System.Collections.ObjectModel;
using IPSxPlugins.Operation.ResultExplicit;


namespace IPSxServiceApi
{
    /// <summary>
    /// Provides high level services with BRAROZOJalnevo Core through the SuperDoc API
    /// </summary>
    public class DCoreAPI
    {
        #region Private and Protected Members
        /// <summary>
        /// Jalnevo controller
        /// </summary>
        private static Controller DCore = null;

        /// <summary>
        /// SuperDoc API structures
        /// </summary>
        private SuperDoc _batch;
        /// <summary>
        /// The scan unit between the batch and its documents.
        /// </summary>
        private SuperDoc _unit;
        private SuperDoc _document; 
        private SuperDoc _page;
        /// <summary>
        /// Set by the first color sheet written.
        /// </summary>
        private bool _isColor;
        /// <summary>
        /// Read in StartBatch and used by every later step.
        /// </summary>
        private bool _ittcEnabled;

        /// <summary>
        /// Indicates last error code
        /// </summary>
        public static int LastError = 0;

        /// <summary>
        /// Indicates last exception
        /// </summary>
        public static Exception LastException = null;

        /// <summary>
        /// Properties, which overwrite important Batch admin data, must not be assigned by API user
        /// </summary>
        private HashSet<string> _prohibitedProperties = new HashSet<string>(new[]{
            "Id", "Index", "ParentId", "Type", "State", "Error", "ErrorMsg", "BirthDate", "AnalyzeState", 
            "QueueId", "LockId", "ClientSplitInProgress", "ClientId", 
            "SourceId", "SourceBatchName", "TargetId", "SplitTag", "SplitOut", "SplitOut", "ClientSplitInProgress", 
            "CID", "BatchId", "WFState",
            } , StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Batch properties which should be ignored when calling ExploreApplicationConfigs
        /// </summary>
        private static readonly HashSet<string> _excludedBatchProperties = new HashSet<string>(new[]{
                "Id", "Index", "ParentId", "Type", "State", "Error", "ErrorMsg", "BirthDate", "AnalyzeState",
                "QueueId", "LockId", "ClientSplitInProgress", "ClientId",
                "SourceId", "SourceBatchName", "TargetId", "SplitTag", "SplitOut", "SplitOut", "ClientSplitInProgress",
                "CID", "BatchId", "WFState",
                // these properties are not important for deployment
                "VerifyDate", "VerifyUser", "VerifyComment", "Result", "SplitToClient", "XmailState", "SPAPSupport", 
                "ForceDocType", "SavedResult", 
            }, StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Document properties which should be ignored when calling ExploreApplicationConfigs
        /// </summary>
        private static readonly HashSet<string> _excludedDocumentProperties = new HashSet<string>(new[]{
                // same as for batch
                "Id", "Index", "ParentId", "Type", "State", "Error", "ErrorMsg", "BirthDate", "AnalyzeState",
                "QueueId", "LockId", "ClientSplitInProgress", "ClientId",
                "SourceId", "SourceBatchName", "TargetId", "SplitTag", "SplitOut", "SplitOut", "ClientSplitInProgress",
                "CID", "BatchId", "WFState",
                // another ones not important for deployment
                "VerifyComment", "Result", "ForceDocType", "SplitToClient", "SavedResult", "XmailState", 
                "ArchivID", "ExpDocId", "SPAPDocument",
                // prio is deployed directly
                "Priority",
            }, StringComparer.OrdinalIgnoreCase);

        #endregion
        
        #region Public Members

        /// <summary>
        /// Initializes an instance of DCoreAPI
        /// </summary>
        public DCoreAPI()
        {
        }

        /// <summary>
        /// Indicates whether the Connect method successfully created a connection
        /// </summary>
        public static bool IsConnected
        {
            // False both before Connect and once the controller asks to disconnect. DCore stays
            // set in that second case, so Connect still returns true early until Disconnect clears
            // it.
            get { return DCore != null && !DCore.DisconnectRequested; }
        }

        /// <summary>
        /// Retrieves all the ids and description for all configured applications
        /// even if they are not licensed 
        /// </summary>
        public static ObservableCollection<KeyValuePair<int, string>> AllApplications
        {
            get
            {
                // Only a non-null result is cached, so a null (offline) result is retried on the
                // next access. A cached list is never refreshed. Because ExploreApplications
                // returns what it gathered before an error, a partial or empty list can be cached
                // too.
                if (_allApplications == null)
                {
                    var apps = ExploreApplications();
                    _allApplications = (apps != null) ? new ObservableCollection<KeyValuePair<int,string>>(apps) : null;
                }
                return _allApplications;
            }
        }
        private static ObservableCollection<KeyValuePair<int, string>> _allApplications;

        /// <summary>
        /// Invokes BRAROZOJalnevo Core to establish a connection. The connection remains until a call 
        /// to Disconnect is made.
        /// </summary>
        public static bool Connect(int component=0)
        {
            // A non-null controller counts as connected here, even if IsConnected is false.
            if (DCore != null) return true;

            bool needsDetach = false;
            try
            {
                // Default profile. Component 1 selects the scan profile, and otherwise the speed
                // setting chooses between two profiles.
                string profile= "I4X\\I4X_UNL_WOM";
                if (component == 1)
                {
                    // Scan
                    profile = "I4X\\I4X_Service_WOM";
                }
                else if (!ManagedProjectServiceSettings.Settings.UnlimitedSpeed)
                {
                    profile = "I4X\\I4X_60_WOM";
                }

                Log.TraceInformation("BRAROZOJalnevo client controller creation");
                // Using reflection to create our COM object
                Guid clsid = new Guid("680B88FA-6F9B-11D5-BD94-00105AD9E0AC");
                DCore = new ControllerClass(); // the class registered under clsid; Type.GetTypeFromCLSID does not exist under Mono
                // E.g.
                // "\HKEY_LOCAL_MACHINE\Software\BRAROZOJalnevo\Jalnevo\DCore\Profiles\I4X\I4X_Service_WOM"
                // for component 1.
                string registryPath = @"\HKEY_LOCAL_MACHINE\Software\BRAROZOJalnevo\Jalnevo\DCore\Profiles\" + profile;
                Log.TraceInformation(string.Format("BRAROZOJalnevo client Attaching to {0}", registryPath));
                DCore.Attach(registryPath, null, null);
                // Set only after Attach succeeded, so the catch blocks detach only a controller
                // that was really attached.
                needsDetach = true;
                Log.TraceInformation("BRAROZOJalnevo client Attached");
                DCore.Connect(-1);
                Log.TraceInformation("BRAROZOJalnevo client connected");
                return true;
            }
            catch (System.Runtime.InteropServices.COMException comex)
            {
                // component might be busy 
                Log.TraceException(comex);
                // A COM failure is logged, stored in LastError and LastException, and reported as
                // false. Any other exception is rethrown. Both paths turn off UseJalnevoServer.
                if (needsDetach) DCore.Detach("");
                DCore = null;
                LastError = comex.ErrorCode;
                LastException = comex;
                ManagedProjectServiceSettings.Settings.UseJalnevoServer = false;
            }
            catch (System.Exception ex)
            {
                Log.TraceException(ex);
                if (needsDetach) DCore.Detach("");
                DCore = null;
                ManagedProjectServiceSettings.Settings.UseJalnevoServer = false;
                throw;
            }
            // Reached only after a COMException.
            return false;
        }

        /// <summary>
        /// Disconnects from the BRAROZOJalnevo Core connection. This frees BRAROZOJalnevo Core to perform other tasks.
        /// </summary>
        public static bool Disconnect()
        {
            try
            {
                if (DCore != null)
                {
                    // The server is disconnected only while a connection handle is open. Detach is
                    // always called.
                    if (DCore.Connector != null && DCore.Connector.ConnectionHandle > 0)
                    {
                        DCore.Disconnect("");
                    }
                    DCore.Detach("");
                    DCore = null;
                    Log.TraceInformation("BRAROZOJalnevo client disconnected");
                    return true;
                }
            }
            catch (Exception ex)
            {
                Log.TraceError(ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Retrieves the ids and description of all the licensed applications
        /// </summary>
        public static IEnumerable<KeyValuePair<int,string>> ExploreApplications()
        {
            if (!IsConnected) return null;
            List<KeyValuePair<int, string>> list = new List<KeyValuePair<int, string>>();
            try
            {
                // Each entry is an object[] with the id at index 0 and the name at index 1.
                object[] objects = DCore.Config.GetClientList() as object[];
                if (objects == null) return null;
                foreach (object o in objects)
                {
                    int id = Convert.ToInt32((o as object[])[0]);
                    string name = (o as object[])[1].ToString();
                    list.Add(new KeyValuePair<int,string>(id, name));
                }
            }
            catch (Exception ex)
            {
                Log.TraceError(ex.Message);
            }
            // Returns null when offline or when the list is not an array. After an error it
            // returns the entries read so far.
            return list;
        }

        /// <summary>
        /// Retrieves the application name for the given application id 
        /// </summary>
        /// <param name="id">The id of the application that must be licensed</param>
        /// <returns>The application name or an empty string if the id was not found or Jalnevo is offline</returns>
        public static string GetApplicationName(int id)
        {
            // FirstOrDefault on a KeyValuePair yields a default pair with a null Value when the id
            // is missing, so ?? turns that into "".
            return AllApplications?.FirstOrDefault(app=>app.Key==id).Value??"";
        }

        /// <summary>
        /// Saves the file in the SystemProfile on BRAROZOJalnevo
        /// </summary>
        /// <param name="applicationid">Destination application id</param>
        /// <param name="projectName">The name of the project without the prefix <applicationname> - </param>
        /// <param name="filePath">The file path of the project zip file to push the scan configuration</param>
        /// <remarks>The method checks if a configuration file with the same projectid and name already exists. If yes it updates the file if no it create a new configuration file</remarks>
        /// <exception cref="COMException">Various com exceptions can arise if Jalnevo is offline or the disk runs out of space or the license token is invalid</exception>
        public static void SetScanConfiguration(int applicationid, string projectName, string filePath)
        {
            if (!IsConnected || string.IsNullOrEmpty(projectName) || string.IsNullOrEmpty(filePath))
            {
                return;
            }
            try
            {
                // The write is done under the scan profile (component 1), and the default profile
                // (component 0) is reconnected afterwards. IsConnected was checked before this
                // switch.
                Disconnect();
                if (!Connect(1)) throw LastException;
                // Looks up an existing entry by the name without its application prefix and reuses
                // its GUID, so the upload overwrites that configuration instead of adding a second
                // one under a new id.
                KeyValuePair<int, Guid> confExists = ConfigurationExists(applicationid, BuildProjectNameWithoutApplicationPrefix(projectName));
                // A Key of -1 means no match was found, so a fresh GUID is made.
                Guid configGuid = (confExists.Key < 0) ? Guid.NewGuid() : confExists.Value;
                byte[] bytes = File.ReadAllBytes(filePath);
                Log.TraceInformation(string.Format("BRAROZOJalnevo project export {0} - {1} - {2} - {3}", applicationid, configGuid, projectName, filePath));
                // The stored name is built as in BuildScanConfigName, e.g. "I4X:Invoices:<guid>".
                // Delete and download must rebuild exactly the same string to reach this entry.
                DCore.Config.SetTenantComponentConfigurationData(applicationid,BuildScanConfigName( configGuid.ToString(), projectName), string.Empty, bytes);
            }
            catch (Exception ex)
            {
                Log.TraceError(string.Format("SetScanConfiguration failed {0} - {1} - {2} - {3}", applicationid, projectName, filePath, ex.Message));
                throw;
            }
            finally
            {
                Disconnect();
                Connect(0);
            }
        }

        /// <summary>
        /// Retrieves all the scan configurations from all applications
        /// </summary>
        /// <returns>An enumerable of ManagedProjectTO or null if no scan configuration or if busy</returns>
        public static IEnumerable<ManagedProjectTO> ExploreScanConfigurations()
        {
            // Applications whose lookup returns null are skipped, so the result can be empty but
            // is not null.
            if (AllApplications == null) return null;
            List<ManagedProjectTO> configurations = new List<ManagedProjectTO>();

            foreach (var app in AllApplications)
            {
                var config = ExploreScanConfigurations(app.Key);
                if (config != null) configurations.AddRange(config);
            }

            return configurations;
        }

        /// <summary>
        /// Retrieves all the scan configurations from Jalnevo for the given application id
        /// </summary>
        /// <param name="applicationid">The destination application id for the scan configurations</param>
        /// <returns>An enumerable of ManagedProjectTO or null if no scan configuration or if busy</returns>
        public static IEnumerable<ManagedProjectTO> ExploreScanConfigurations(int applicationid)
        {
            // Also guards IsConnected, because DCore is used directly below without a try block.
            if (!ApplicationExists(applicationid)) return null;
            object[] objects = DCore.Config.GetTenantComponentConfigurationList(applicationid) as object[];
            // An empty server list gives null, not an empty enumerable.
            if (objects == null || objects.Length == 0) return null;
            var configurations = new List<ManagedProjectTO>();
            foreach (var o in objects)
            {
                var project = new ManagedProjectTO();
                // Only names splitting into exactly three ':' parts are listed, so a project name
                // that itself contains ':' is skipped. new Guid and the DateTime cast throw if the
                // server entry has another format, and nothing here catches that.
                var projectFoldersStructure = TokenizeConfigName((o as object[])[0].ToString());
                if (projectFoldersStructure != null)
                {
                    project.Name = projectFoldersStructure[1];
                    project.Id = new Guid(projectFoldersStructure[2]);
                    project.JalnevoApplicationID = applicationid;
                    project.ModificationDateTime = (DateTime)(o as object[])[4];
                    configurations.Add(project);
                }
            }
            return configurations;
        }

        /// <summary>
        /// Delete the scan configuration associated with the given application id from BRAROZOJalnevo
        /// </summary>
        /// <param name="applicationid">The application id of the destination configuration</param>
        /// <param name="projectName">The name of the project without the prefix <applicationname> - </param>
        /// <param name="projectid">The id of the project</param>
        /// <returns>True if the method succeeded. False if Jalnevo busy or project/application not found</returns>
        public static bool DeleteScanConfiguration(int applicationid, string projectName, string projectid)
        {
            if (!IsConnected) return false;
            try
            {
                Disconnect();
                if (!Connect(1)) return false;
                Log.TraceInformation(string.Format("BRAROZOJalnevo project delete {0} - {1} - {2}", applicationid, projectid, projectName));
                // The name must match the one SetScanConfiguration stored, i.e. the unprefixed
                // project name plus the same project id.
                bool done = DCore.Config.DeleteTenantComponentConfiguration(applicationid, BuildScanConfigName(projectid, projectName));
                Log.TraceInformation("BRAROZOJalnevo project delete " + (done ? "succeeded": "failed"));
                return done;
            }
            catch (Exception ex)
            {
                Log.TraceError(string.Format("DeleteScanConfiguration failed {0} - {1} - {2} - {3}", applicationid, projectName, projectid, ex.Message));
                throw;
            }
            finally
            {
                Disconnect();
                Connect(0);
            }
        }

        /// <summary>
        /// Retrieves the Scan Configuration from the System Profile of the given application id
        /// </summary>
        /// <param name="applicationid">The id of the application in which the Scan Configuration is stored</param>
        /// <param name="projectName">The name of the project without the prefix <applicationname> - </param>
        /// <param name="projectid">The id of the project</param>
        /// <param name="destinationProjectPath">The folder in which the project will be stored temporarily</param>
        /// <returns>ManagedProject to use in the IPSx Interface</returns>
        public static ManagedProject GetScanConfiguration(int applicationid, string projectName, string projectid, string destinationProjectPath)
        {
            if (!IsConnected) return null;

            ManagedProject project = null;
            Log.TraceInformation(string.Format("GetScanConfiguration - Calling DownloadFilesScanConfigurationFiles application:{0} Project:{1} {2} destination:{3}", applicationid, projectName, projectid, destinationProjectPath));
            // Passing true clears the project folder first, so stale files from an earlier
            // download do not survive.
            string projectPath = DownloadFilesScanConfigurationFiles(applicationid, projectName, projectid, destinationProjectPath, true);
            if (string.IsNullOrEmpty(projectPath)) return null;
            try
            {
                string appName = GetApplicationName(applicationid);
                string displayName = string.Format("{0} - {1}", appName, projectName);
                string projFolderOri = Path.Combine(destinationProjectPath, displayName);

                // set to true used to improve performance because doing so we skip any circular references checks in zones tables
                ZoneCollection.IsImporting = true;
                Log.TraceInformation(string.Format("GetScanConfiguration - Loading project.ipsx at {0}", projectPath));
                var scanConfProject = ProjectCollection.Instance.Load(Path.Combine(projectPath, "project.ipsx"), true, true);
                ZoneCollection.IsImporting = false;
                if (scanConfProject != null)
                {
                    scanConfProject.DisplayName = displayName;
                    project = new ManagedProject(scanConfProject);
                    project.Id = new Guid(projectid);
                    project.JalnevoApplicationID = applicationid;
                    project.CreationDateTime = scanConfProject.CreationDateTime;
                    project.ModificationDateTime = scanConfProject.ModificationDateTime;
                    project.ShareProject = true;                    
                    scanConfProject.JalnevoApplicationID = applicationid;
                    Log.TraceInformation("GetScanConfiguration - Saving project");
                    scanConfProject.Save(null, project.Id.ToString(), true);
                }
            }
            catch (Exception ex)
            {
                Log.TraceException(ex, "GetScanConfiguration failed");
            }
            return project;
        }

        public static string DownloadFilesScanConfigurationFiles(int applicationid, string projectName, string projectid, string destinationProjectPath, bool cleanDestinationProjectPath=false)
        {
            if (!IsConnected) return string.Empty;

            Log.TraceInformation(string.Format("DownloadFilesScanConfigurationFiles - GetTenantComponentConfigurationData application:{0} project {1} {2}", applicationid, projectid, projectName));
            byte[] buffer = DCore.Config.GetTenantComponentConfigurationData(applicationid, BuildScanConfigName(projectid, projectName)) as byte[];
            if (buffer == null) return string.Empty;

            // The zip is named after the project id and is removed in the finally block whether or
            // not extraction worked.
            string scanConfigZipFilePath = Path.Combine(destinationProjectPath, string.Format("{0}.zip", projectid));
            try
            {
                string appName = GetApplicationName(applicationid);
                // The folder is "<application name> - <project name>", e.g. "Sales - Invoices". An
                // unknown application gives " - Invoices".
                string displayName = string.Format("{0} - {1}", appName, projectName);
                string projFolderOri = Path.Combine(destinationProjectPath, displayName);

                #region Delete existing files before copying
                if (cleanDestinationProjectPath)
                {
                    // Only the project folder is cleared, not the whole destination path.
                    FileIO.TryDeleteDirectory(projFolderOri, "*.*");
                }
                #endregion

                // The zip is written next to the project folder before extraction.
                File.WriteAllBytes(scanConfigZipFilePath, buffer);

                Log.TraceInformation("DownloadFilesScanConfigurationFiles - Extracting zip file");

                // any counters file must be excluded
                FileIO.Extract(scanConfigZipFilePath, projFolderOri, CopyFlags.Overwrite|CopyFlags.Recursive|CopyFlags.NolevelNav, null, new[] { "counters" });

                // return the path to the scan configuration
                return projFolderOri;
            }
            catch (Exception ex)
            {
                Log.TraceError(string.Format("DownloadFilesScanConfiguration failed...{0} - {1} - {2} - {3}", applicationid, projectName, projectid, ex.Message));
            }
            finally
            {
                FileIO.TryDelete(scanConfigZipFilePath);
            }
            // Callers treat an empty string as failure.
            return string.Empty;
        }

        private static KeyValuePair<int, Guid> ConfigurationExists(int applicationId, string projectName)
        {
            if (!string.IsNullOrEmpty(projectName))            
            {
                // The comparison is case-sensitive, and the first match wins if several entries
                // share a name.
                var config = ExploreScanConfigurations(applicationId)?.FirstOrDefault(c => c.Name.Equals(projectName));
                if (config != null)
                {
                    return new KeyValuePair<int, Guid>(applicationId, config.Id);
                }
            }
            return new KeyValuePair<int, Guid>(-1, Guid.Empty);
        }

        private static bool ApplicationExists(int applicationid)
        {
            if (!IsConnected) return false;
            try
            {
                int appid = -1;
                object[] objects = DCore.Config.GetClientList() as object[];
                if (objects == null) return false;
                foreach (object o in objects)
                {
                    int id = Convert.ToInt32((o as object[])[0]);
                    if (id == applicationid)
                    {
                        appid = id;
                        break;
                    }
                }
                // appid starts at -1, so only a matching id of zero or more counts as existing.
                return (appid>=0); 
            }
            catch
            {
                // Any exception while reading the list is reported as a missing application.
                Log.TraceError(string.Format("Application {0} is missing",applicationid));
                return false;
            }
        }

        /// <summary>
        /// Retrieves the properties present at Batch or Document level in Jalnevo for the given application id
        /// </summary>
        /// <param name="targetClientId">The id of the licensed client for which the levels must be retrieved</param>
        /// <param name="level">0 for document level only barcode properties and 3 for batch level all properties except excluded</param>
        /// <returns>An enumerable of key value pairs for each property name and base type</returns>
        /// <remarks>Differences with SuperDoc Batch and Document enumerated properties. 
        /// This function ignores ExceptionResultId and ExceptionScanId at document level.
        /// This function ignores Batch exclusion of Document and Page
        ///</remarks>
        public static IEnumerable<KeyValuePair<string, BaseType>> ExploreApplicationConfigs(int targetClientId, int level)
        {
            if (!IsConnected) return null;
            try 
            {
                List<KeyValuePair<string, BaseType>> properties = new List<KeyValuePair<string, BaseType>>();

                // get the description of all properties in Batch level=3, Document level=0
                string pattern = string.Format("/LEVEL[{0}]/PROPERTY", level);

                foreach (DNode node in DCore.Config.DocLevelInfo.GetDescendants(pattern))
                {
                    if (node == null) continue;
                    // the name is a good indication
                    string propName = (string)node.GetDescendant("./NAME").Value;
                    // Level 3 uses the batch exclusions. Level 0 keeps only Barcode* and *Path
                    // names. Any other level uses the document exclusions.
                    if (level == 3)
                    {
                        if (_excludedBatchProperties.Contains(propName)) continue;
                    }
                    else if (level == 0) // document
                    {
                        // only the barcodes are handled like enums at document level
                        if (!propName.StartsWith("Barcode", StringComparison.InvariantCultureIgnoreCase) &&
                            !propName.EndsWith("Path", StringComparison.InvariantCultureIgnoreCase)) continue; 
                        // Drops the first character, so a side-prefixed path field reported by the
                        // server comes back under the name WritePage is given, e.g. "FImagePath"
                        // becomes "ImagePath". Barcode names are kept as they are.
                        if (propName.EndsWith("Path", StringComparison.InvariantCultureIgnoreCase))
                        {
                            // image paths must not be sent as is, all images will reference the same path
                            propName=propName.Substring(1);
                        }
                    }
                    else if (_excludedDocumentProperties.Contains(propName)) continue;
                    
                    // Server VB types are mapped to BaseType. vbCurrency maps to TypeDecimal and
                    // vbDecimal to TypeFloat. Every type not listed, such as vbSingle, falls back
                    // to TypeString.
                    VbVarType propType = (VbVarType)node.GetDescendant("./TYPE").Value;
                    BaseType type = BaseType.TypeString;
                    switch (propType)
                    {
                        case VbVarType.vbBoolean: type = BaseType.TypeBoolean; break;
                        case VbVarType.vbInteger:
                        case VbVarType.vbLong:
                        case VbVarType.vbByte: type = BaseType.TypeInt; break;
                        case VbVarType.vbCurrency: type = BaseType.TypeDecimal; break;
                        case VbVarType.vbDate: type = BaseType.TypeDate; break;
                        case VbVarType.vbDecimal: type = BaseType.TypeFloat; break;
                        case VbVarType.vbDouble: type = BaseType.TypeDouble; break;
                        default:
                        case VbVarType.vbString: type = BaseType.TypeString; break;
                    }
                    properties.Add(new KeyValuePair<string, BaseType>(propName, type));
                }
                return properties;
            }
            catch (Exception ex)
            {
                // Any error returns null and drops the properties collected so far.
                Log.TraceError(ex.Message);
            }
            return null;
        }

        private static string[] TokenizeConfigName(string name)
        {
            var projectFolders = name.Split(':');
            // Expected parts: "I4X", the project name, the project id.
            if (projectFolders.Length == 3) return projectFolders;
            return null;
        }

        private static string BuildScanConfigName(string projectid, string projectName)
        {
            // E.g. ("<guid>", "Sales - Invoices") gives "I4X:Invoices:<guid>".
            return string.Format("I4X:{0}:{1}", BuildProjectNameWithoutApplicationPrefix(projectName), projectid);
        }

        private static string BuildProjectNameWithoutApplicationPrefix(string projectName)
        {
            if (string.IsNullOrEmpty(projectName)) return string.Empty;
            string tmpProjectName;
            // Cuts at the first " - " only: "Sales - Q1 - Invoices" becomes "Q1 - Invoices". A
            // name without the separator is kept unchanged, and null or empty gives "".
            int pos = projectName.IndexOf(" - ");
            if (pos < 0)
                tmpProjectName = projectName;
            else
                tmpProjectName = projectName.Substring(pos + 3);
            return tmpProjectName;
        }

        #endregion

        #region IPS Interface

        /// <summary>
        /// Starts to write a new batch and a "Qualified Scan" unit
        /// </summary>
        /// <param name="batch"></param>
        /// <param name="applicationId"></param>
        public void StartBatch(Node batch, int applicationId)
        {
            if (!IsConnected) return;

            // note: mulitple batches or docs could be managed at the same time by using different superdocs, but this requires IPS job management a little improvement
            // Additional properties must be created already in Jalnevo environment
            FieldCollection fields = batch.GetFields();

            // check existence of additional batch level properties; get or check the priority
            int prio = (int)Priority.Normal;
            foreach (Field f in fields)
            {
                if (f.Name == "Priority")
                {
                    // If parsing fails, TryParse sets prio to 0, not to Normal.
                    int.TryParse(f.ValueAsString, out prio);
                    continue;
                }
                // All fields are checked before any superdoc exists, so a rejected field throws
                // without leaving a batch to discard.
                if (_prohibitedProperties.Contains(f.Name))
                {
                    throw new InvalidOperationException(string.Format("Batch property {0} cannot be assigned", f.Name));
                }
                if (!DCore.Config.DocPropertyExists((int)DCPCategory.CatBatchData, f.Name))
                {
                    throw new InvalidOperationException(string.Format("Batch property {0} is not defined", f.Name));
                }
            }

            // Get important feature info: Is IttC installed, CorRsp installed, ...
            _ittcEnabled = DCore.Config.SupportsFeature(ECoreFeature.crFeatureStatistics);

            try
            {
                // initialize Batch
                CreateBatch();

                // start creating the batch header
                if (_ittcEnabled) _batch.StartProcessing();

                // sets the batch name, client, id
                _batch.Name = batch.Name;
                // ClientId is in the prohibited list for user fields, so it is set only from
                // applicationId.
                _batch["ClientId"] = applicationId;

                // use Priority item, if set, Normal as default
                _batch.Priority = prio;

                // set other properties; use booleans and strings, avoid converting to numbers and dates and transform them to strings
                foreach (Field f in fields)
                {
                    if (f.Name == "Priority") continue;
                    // Booleans and dates are passed as values, and everything else is passed as a
                    // string.
                    if (f.Descriptor.Type.BaseType == BaseType.TypeBoolean || f.Descriptor.Type.BaseType == BaseType.TypeDate)
                    {
                        _batch[f.Name] = f.Value;
                    }
                    else
                    {
                        _batch[f.Name] = f.ValueAsString;
                    }
                }

                if (_ittcEnabled) _batch.FinishProcessing();

                // save in database
                _batch.Commit();

                // Note: Batch superdoc is now committed, but batch is not state "Scanned" until unit is not scanned, 
                // thus we do not see the batch neither in verify client nor in data scanner

                // we are using a qualified scan unit
                _unit = _batch.CreateChild();
                if (_ittcEnabled) _unit.StartProcessing();

                // Indicate scanned state and commit to send it to Jalnevo invokes CmdGetFileSize for each page
                _unit.State = EDocState.crStateScanned;
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to StartBatch"+ ex.Message);
                // Marks the partly written batch as deleted and releases all superdocs before
                // rethrowing.
                DiscardBatch();
                throw ex;
            }
        }

        /// <summary>
        /// Creates a new document at batch level
        /// </summary>
        /// <param name="document"></param>
        public void StartDocument(Node document)
        {
            if (!IsConnected) return;

            // Additional properties must be created already in Jalnevo environment
            FieldCollection fields = document.GetFields();

            // retrieve document priority
            int prio = (int)Priority.Normal;
            foreach (Field f in fields)
            {
                if (f.Name == "Priority")
                {
                    int.TryParse(f.ValueAsString, out prio);
                    continue;
                }
                if (_prohibitedProperties.Contains(f.Name))
                {
                    throw new InvalidOperationException(string.Format("Document property {0} cannot be assigned", f.Name));
                }
                if (!DCore.Config.DocPropertyExists((int)DCPCategory.CatDocData, f.Name))
                {
                    throw new InvalidOperationException(string.Format("Document property {0} is not defined", f.Name));
                }
            }

            try
            {
                // Documents hang under the unit, so StartBatch must have run first. Otherwise the
                // failure ends in DiscardBatch.
                _isColor = false;
                _document = _unit.CreateChild();
                if (_ittcEnabled) _document.StartProcessing();

                // use Priority item, if set, Normal as default
                _document.Priority = prio;
                
                // set properties; use booleans and strings, avoid converting to numbers and dates and transform them to strings
                foreach (Field f in fields)
                {
                    if (f.Name == "Priority") continue;
                    if (f.Descriptor.Type.BaseType == BaseType.TypeBoolean || f.Descriptor.Type.BaseType == BaseType.TypeDate)
                    {
                        _document[f.Name] = f.Value;
                    }
                    else
                    {
                        _document[f.Name] = f.ValueAsString;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to StartDocument"+ex.Message);
                DiscardBatch();
                throw ex;
            }
        }

        /// <summary>
        /// Stores the batch at Jalnevo
        /// </summary>
        public void EndBatch()
        {
            if (!IsConnected) return;

            // Without a started batch and unit there is nothing to store.
            if (_batch == null || _unit == null) return;

            // Provide unit to system for processing
            try
            {
                // Commit unit with all underlying stuff
                // Indicate scanned state and commit to the system
                if (_ittcEnabled) _unit.FinishProcessing();

                // caution: we have to commit the whole tree here rather than _unit.Commit()
                _unit.CommitTree();

                // now indicate batch as scanned
                if (_ittcEnabled) _batch.StartProcessing();
                // The batch is flagged scanned only after its unit tree has been committed.
                _batch.State = EDocState.crStateScanned;
                if (_ittcEnabled) _batch.FinishProcessing();
                
                // sends a message to IConnex queue Q~WFC on batch scanned event for experts
                // internally we call super.Commit()
                _batch.CommitTree();
                // Sent only after CommitTree, so the queued batch already exists in the database.
                DCore.SendJob("QWFC", _batch, 100);

                // cleanup variables, because COM objects will become invalid
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to EndBatch"+ex.Message);
                DiscardBatch();
                throw ex;
            }
            finally
            {
                // Both superdocs are released on success and failure. After DiscardBatch they are
                // already null, which DisposeSuperDoc ignores.
                DisposeSuperDoc(ref _unit);
                DisposeSuperDoc(ref _batch);
            }
        }

        /// <summary>
        /// Stores the document at the opened batch level
        /// </summary>
        public void EndDocument()
        {
            if (!IsConnected) return;

            // The document is not committed here. It is stored with the unit's CommitTree in
            // EndBatch.
            if (_document == null) return;
            try
            {
                // Document state scanned unit committed!! 
                // Indicate scanned state and commit to the system
                _document.State = EDocState.crStateScanned;
                if (_ittcEnabled) _document.FinishProcessing();

                // ending a document, means the last page is also ended
                DisposeSuperDoc(ref _page);
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to EndDocument" + ex.Message);
                DiscardBatch();
                throw ex;
            }
            finally
            {
                DisposeSuperDoc(ref _document);
            }
        }

        /// <summary>
        /// Stores the page at document level
        /// </summary>
        public void EndPage()
        {
            DisposeSuperDoc(ref _page);
        }

        /// <summary>
        /// Writes one page in a superdoc, and commits it to parent level, if one of both sheets are successfully stored
        /// </summary>
        /// <param name="image"></param>
        /// <remarks>If the sides array is empty, the page will be committed without image content; Sides array must match 3 entry: Front, Rear and reserver</remarks>
        public void WritePage(Node node, Image[] image, bool attachment, ImageSide side)
        {
            // Fewer than three entries writes nothing and creates no page.
            if (image.Count() < 3) return;
            try
            {
                // Entry 0 is always written. Entry 2 is preferred over entry 1, and both go to the
                // same side given by the caller.
                if (image[0] != null)
                {
                    WriteSheet(image[0], side);
                }
                if (image[2] != null)
                {
                    WriteSheet(image[2], side);
                }
                else if (image[1] != null)
                {
                    WriteSheet(image[1], side);
                }

                if (_page == null)
                {
                    _page = _document.CreateChild();
                    _page.State = EDocState.crStateScanned;
                }

                if (_page.Kind != EDocKind.crKindAttachment && attachment)
                {
                    // set the kind of the page
                    _page.Kind = EDocKind.crKindAttachment;
                }
                
                // write user defined image or attachment specific data
                foreach (Field f in node.GetFields())
                {
                    // images must be send with an Image# prefix not Path
                    string fieldName= f.Name;
                    if (f.Name.EndsWith("Path", StringComparison.InvariantCultureIgnoreCase))
                    {
                        // Path fields are sent with a one-letter side prefix: "ImagePath" on the
                        // front goes out as "FImagePath", on the rear as "RImagePath".
                        // ExploreApplicationConfigs strips this letter again.
                        fieldName = string.Format("{0}{1}", (side == ImageSide.Front) ? "F" : "R", f.Name);
                    }
                    _page[fieldName] = f.ValueAsString;
                }
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to WritePage" + ex.Message);
                DiscardBatch();
                throw ex;
            }
        }

        /// <summary>
        /// Writes one sheet to a superdoc child page; if there is no page to write, a new one will be created. Some additional properties will be submitted.
        /// </summary>
        /// <param name="image"></param>
        /// <remarks>The children will be committed automatically in the framework</remarks>
        private void WriteSheet(Image image, ImageSide side)
        {
            MemoryStream jpegStream = null;
            try
            {
                // The page is created on first use, so sheets written before EndPage go to the
                // same page.
                if (_page == null)
                {
                    _page = _document.CreateChild();
                    _page.State = EDocState.crStateScanned;
                }

                ImageType imgType = Image.GetFromBpp(image.BitsPerPixel);

                // if the 2nd or next sheets is already RGB and the actual one is BW, skip this one, only RGB is allowed
                if (_isColor && imgType == ImageType.Bitonal) return;

                Sheet mySheet = _page.ClassData as Sheet;
                jpegStream = new MemoryStream();
                // note: could be stored directly as TIFF with internal headers
                image.IdrsImage.Save(jpegStream, (imgType==ImageType.Gray)?FileFormat.JPEGGray:FileFormat.JPEGColor);
                ((_Page)(side == ImageSide.Front ? mySheet.FrontPage : mySheet.RearPage))[(imgType == ImageType.Gray) ? EImageTag.TagEmbeddedJPEG : EImageTag.TagSCBImageObject] = jpegStream.ToArray();

                if (imgType == ImageType.Color)
                {
                    _isColor = true;
                }
            }
            catch (Exception ex)
            {
                Log.TraceError("Failed to WriteSheet" + ex.Message);
                DiscardBatch();
                // WritePage's catch calls DiscardBatch again, which then finds every superdoc
                // already null.
                throw;
            }
        }

        /// <summary>
        /// Discard a batch
        /// </summary>       
        public void DiscardBatch()
        {
            if (_batch != null)
            {
                // The batch is flagged deleted and committed, then sent to the same queue as
                // EndBatch but with job code 102.
                _batch.State = EDocState.crStateDeleted;
                _batch.CommitTree();
                DCore.SendJob("QWFC", _batch, 102);
            }
            DisposeAllSuperDocs();
        }
        
        #endregion

        #region Private Methods

        /// <summary>
        /// Creates the batch and its unit 
        /// </summary>
        private void CreateBatch()
        {
            DisposeAllSuperDocs();
            _batch = DCore.CreateSuperDoc();
        }

        /// <summary>
        /// Raices the given SuperDoc instance to null after disposing it
        /// </summary>
        private void DisposeSuperDoc(ref SuperDoc superdoc)
        {
            if (superdoc == null) return;
            // Nulling the reference lets the null checks in the End methods see that it is gone.
            superdoc.Dispose();
            superdoc = null;
        }

        /// <summary>
        /// Unref all superdoc after disposing them
        /// </summary>
        private void DisposeAllSuperDocs()
        {
            // Released from the batch down to the page.
            DisposeSuperDoc(ref _batch);
            DisposeSuperDoc(ref _unit);
            DisposeSuperDoc(ref _document);
            DisposeSuperDoc(ref _page);
        }

        #endregion
    }
}
