namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Interface implemented by the AddInManager.
    /// </summary>
    public interface IAddInManager
    {
        /// <summary>
        /// Version of AddInManager
        /// </summary>
        string Version { get; }

        /// <summary>
        /// Object for storage-management
        /// </summary>
        IStorageManager StorageManager { get; }

        /// <summary>
        /// Connect to a controller
        /// </summary>
        /// <param name="Controller">a controller</param>
        void Connect(object Controller);

        /// <summary>
        /// Disconnect from the controller
        /// </summary>
        void Disconnect();

        /// <summary>
        /// Check if an event exists for a data-handler
        /// </summary>
        /// <param name="HandlerType">Type of the Data-Add-In</param>
        /// <param name="EventName">Name of the event</param>
        /// <param name="Identifier">The Add-In identifier, normally the name of the job group, document, field or column</param>
        /// <returns>True if the event exists, otherwise false</returns>
        bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier);

        /// <summary>
        /// Fire an data-event
        /// </summary>
        /// <param name="HandlerType">Type of the Data-Add-In</param>
        /// <param name="EventName">Name of the event</param>
        /// <param name="Identifier">The Add-In identifier, normally the name of the job group, document, field or column</param>
        /// <param name="Parameters">Parameters of the Add-In-Method</param>
        /// <param name="PreviousHandlerCalled">If true, the Add-In doesn't support this event</param>
        /// <param name="PreviousHandlerResult">If PreviousHandlerCalled = false, the result of the event. Add-In-method can simply return this-value or set your own value.</param>
        /// <returns>The return value of the Add-In-method</returns>
        object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Get constraints for a certain document
        /// </summary>
        /// <param name="DocumentName">Document Name</param>
        /// <returns>A list of constraints</returns>
        ConstraintInfoList GetConstraints(string DocumentName);

        /// <summary>
        /// Check if a constraint Method exists
        /// </summary>
        /// <param name="DocumentName">Document name</param>
        /// <param name="ConstraintName">Constraint name</param>
        /// <returns>True if the constraint Method exists, otherwise false</returns>
        bool ExistsConstraint(string DocumentName, string ConstraintName);

        /// <summary>
        /// Fire a constraint method
        /// </summary>
        /// <param name="DocumentName">Document name</param>
        /// <param name="ConstraintName">Constraint name</param>
        /// <param name="Result">Result-Field</param>
        /// <param name="Parameters">Constraint-Parameters</param>
        /// <returns>The returrn value of the constraint method</returns>
        EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters);

        /// <summary>
        /// Check if an event for a component-Add-In exists
        /// </summary>
        /// <param name="HandlerType">Type of the component-Add-In</param>
        /// <param name="EventName">Name of the event</param>
        /// <param name="ClientID">ID of the client in which the Add-In was loaded</param>
        /// <returns>True if the event exists, false otherwise</returns>
        bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID);

        /// <summary>
        /// Fires an event for a component-Add-In
        /// </summary>
        /// <param name="HandlerType">Type of the component-Add-In</param>
        /// <param name="EventName">Name of the event</param>
        /// <param name="ClientID">ID of the client in which the Add-In was loaded</param>
        /// <param name="Parameters">Parameters of the Add-In-Method</param>
        /// <param name="PreviousHandlerCalled">If true, the Add-In doesn't support this event</param>
        /// <param name="PreviousHandlerResult">If IPreviousHandlerCalled = false, the result of the event. Add-In-method can simply return this-value or set your own value.</param>
        /// <returns>The return value of the Add-In method</returns>
        object FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Load all Add-Ins defined in role
        /// </summary>
        /// <param name="AddInType">Type of the Add-In</param>
        /// <param name="RoleName">Role defined in XConfiguration</param>
        /// <param name="ClientID">ID of the client, in which the Add-Ins are loaded</param>
        void LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Unload all Add-Ins defined in role
        /// </summary>
        /// <param name="AddInType">Type of the Add-In</param>
        /// <param name="RoleName">Role defined in XConfiguration</param>
        /// <param name="ClientID">ID of the client, in which the Add-Ins are loaded</param>
        void UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Clean up unused Add-In instances
        /// </summary>
        void CleanUp();

        /// <summary>
        /// Unload all loaded Add-Ins
        /// </summary>
        void UnloadAllAddIns();
    }

    /// <summary>
    /// Interface for Constraint informations
    /// </summary>
    public interface IConstraintInfo
    {
        /// <summary>
        /// List of Fields referenced by the Constraint
        /// </summary>
        FieldInfoList Fields { get; }

        /// <summary>
        /// Method name of the Constraint-Add-In-method
        /// </summary>
        string MethodName { get; }

        /// <summary>
        /// Name of the Constraint
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Constraint type
        /// </summary>
        EConstraintType Type { get; }

        /// <summary>
        /// Priority of the Constraint
        /// </summary>
        int Priority { get; }
    }

    /// <summary>
    /// A list of Constraints
    /// </summary>
    public interface IConstraintInfoList
    {
        /// <summary>
        /// Get informations by index
        /// </summary>
        ConstraintInfo this[int index] { get; }

        /// <summary>
        /// Get informations by name
        /// </summary>
        ConstraintInfo this[string index] { get; }

        /// <summary>
        /// Check if a Constraint exists
        /// </summary>
        /// <param name="ConstraintName">Name of the Constraint</param>
        /// <returns>True if it exists, otherwise false</returns>
        bool Exists(string ConstraintName);
    }

    /// <summary>
    /// Interface for deployment-informations about an Add-In
    /// </summary>
    public interface IDeployInfo
    {
        /// <summary>
        /// Type of the Add-In
        /// </summary>
        EAddInType AddInType { get; }

        /// <summary>
        /// Name of the Add-In
        /// </summary>
        string AddInName { get; }

        /// <summary>
        /// Source project-path of the Add-In-assembly
        /// </summary>
        string AssemblySourcePath { get; }

        /// <summary>
        /// Deployed path of the Add-In-Assembly
        /// </summary>
        string AssemblyDeployPath { get; }

        /// <summary>
        /// Addtional external files of the Add-In
        /// </summary>
        IExternalFileInfo[] ExternalFiles { get; }

        /// <summary>
        /// Assemblysize of the Add-In-Assembly
        /// </summary>
        long AssemblySize { get; }

        /// <summary>
        /// Timestamp of the Add-In-Assembly
        /// </summary>
        System.DateTime AssemblyTimeStamp { get; }

        /// <summary>
        /// Check if filenames are the same
        /// </summary>
        /// <param name="TargetInfo">Information to check</param>
        /// <returns>True if all file names are the same, otherwise false</returns>
        bool IsSameFileList(IDeployInfo TargetInfo);

        /// <summary>
        /// Get the size of the all deployed files
        /// </summary>
        /// <returns>The sum of the file sizes of all deployed files</returns>
        long GetSizeOfFileList();
    }

    /// <summary>
    /// Interface contains document informations
    /// </summary>
    public interface IDocumentInfo
    {
        /// <summary>
        /// List of constraints for the document
        /// </summary>
        ConstraintInfoList Constraints { get; }

        /// <summary>
        /// Document Name
        /// </summary>
        string Name { get; }
    }

    /// <summary>
    /// Interface for external file informations about an Add-In
    /// </summary>
    public interface IExternalFileInfo
    {
        /// <summary>
        /// File name of external file
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Source project-path of the Add-In-assembly
        /// </summary>
        string SourcePath { get; }

        /// <summary>
        /// Deployed path of the Add-In-assembly
        /// </summary>
        string DeployPath { get; }

        /// <summary>
        /// Filesize of the Add-In-assembly
        /// </summary>
        long FileSize { get; }

        /// <summary>
        /// Timestamp of the Add-In-assembly
        /// </summary>
        System.DateTime FileTimeStamp { get; }

        /// <summary>
        /// Is the same file for another Add-In
        /// </summary>
        /// <param name="TargetInfo">Information to check</param>
        /// <returns>True if it is the same file, otherwise false</returns>
        bool IsSameFile(IExternalFileInfo TargetInfo);
    }

    /// <summary>
    /// Interface for information about field lists
    /// </summary>
    public interface IFieldInfo
    {
        /// <summary>
        /// True if value is input only
        /// </summary>
        bool InOnly { get; }

        /// <summary>
        /// True if value must be valid
        /// </summary>
        bool MustBeValid { get; }

        /// <summary>
        /// Name of the Field
        /// </summary>
        string Name { get; }
    }

    /// <summary>
    /// Interface contains a list of fields
    /// </summary>
    public interface IFieldInfoList
    {
        /// <summary>
        /// Gets access to FieldInfo by index
        /// </summary>
        FieldInfo this[int index] { get; }

        /// <summary>
        /// Gets access to FieldInfo by name
        /// </summary>
        FieldInfo this[string index] { get; }

        /// <summary>
        /// Check if a Field exists
        /// </summary>
        /// <param name="FieldName">FieldName</param>
        /// <returns>True if the field exists, otherwise false</returns>
        bool Exists(string FieldName);
    }

    /// <summary>
    /// Interface for the StorageManger
    /// </summary>
    public interface IStorageManager
    {
        /// <summary>
        /// Add-Ins directory
        /// </summary>
        string AddInDirectory { get; set; }

        /// <summary>
        /// Add-In templates directory  
        /// </summary>
        string AddInTemplateDirectory { get; set; }

        /// <summary>
        /// Set CID for StorageManager
        /// </summary>
        /// <param name="CID">Configuration ID</param>
        void SetCID(object CID);

        /// <summary>
        /// Get deploy informations of all Add-Ins
        /// </summary>
        /// <returns>An array with deploy informations</returns>
        IDeployInfo[] GetDeployInfo();

        /// <summary>
        /// Get the deployment size of all Add-Ins in a role
        /// </summary>
        /// <param name="RoleName">role name in component configuration</param>
        /// <returns>Deployment size in bytes</returns>
        long GetDeploySizeByRole(string RoleName);

        /// <summary>
        /// Get deployment size of all Add-Ins
        /// </summary>
        /// <returns>Deployment size in bytes</returns>
        long GetDeploySize();

        /// <summary>
        /// Get deploy informations of all Add-Ins by role
        /// </summary>
        /// <param name="RoleName">role name in component configuration</param>
        /// <returns>An array with deploy informations</returns>
        IDeployInfo[] GetDeployInfoByRole(string RoleName);

        /// <summary>
        /// Checks if all needed Add-Ins and templates are present
        /// </summary>
        /// <returns>True if all ok, otherwise false</returns>
        bool CheckAddInConsistency();

    }
}
