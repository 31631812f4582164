using System;
using System.Collections.Generic;
using System.IO;

using System.Runtime.InteropServices;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Interface of the AddInManager to provide access to the addins and controling them.
    /// </summary>
    [Guid("FCB8A475-F4DA-4E31-84F3-8A308543656B")]
    public interface IAddInManager
    {
        /// <summary>
        /// Version string
        /// </summary>
        [DispId(1)]
        string Version { get;}

        /// <summary>
        /// StorageManager which is used by file management routines
        /// </summary>
        [DispId(2)]
        IStorageManager StorageManager { get;}

        #region methods with no state 

        /// <summary>
        /// Connects the CID contents to the addin manager
        /// </summary>
        /// <param name="Controller">CID object containing bin and config data to be accessed.</param>
        /// <remarks>This must be called once before any other action can be done in the addin manager</remarks>
        [DispId(10)]
        void Connect(object Controller);

        /// <summary>
        /// Disconnects the current CID object from the addin manager
        /// </summary>
        [DispId(11)]
        void Disconnect();

        /// <summary>
        /// Reports whether an add-in handles the given data event for the handler type and
        /// identifier.
        /// </summary>
        [DispId(20)]
        bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier);

        /// <summary>
        /// Raises a data event. The parameters are passed by reference so the handler can change
        /// them, and the previous handler's call state and result are passed through for chaining.
        /// </summary>
        [DispId(21)]
        object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Returns the constraints configured for the given document type.
        /// </summary>
        [DispId(22)]
        ConstraintInfoList GetConstraints(string DocumentName);

        [DispId(23)]
        bool ExistsConstraint(string DocumentName, string ConstraintName);

        /// <summary>
        /// Runs a named constraint for a document. The ref parameters may be modified by the
        /// constraint.
        /// </summary>
        [DispId(24)]
        EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters);

        /// <summary>
        /// Component events are looked up per ClientID, matching the client passed to
        /// LoadAddInsForComponentRole.
        /// </summary>
        [DispId(25)]
        bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID);

        /// <summary>
        /// Raises a component event for one client, with the same by-reference parameters and
        /// chaining values as FireDataEvent.
        /// </summary>
        [DispId(26)]
        object FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Load all addins for the specified role and addintype for a client
        /// </summary>
        /// <param name="AddInType">AddIn type</param>
        /// <param name="RoleName">Role</param>
        /// <param name="ClientID">Client ID which is allowed to use the specified addins</param>
        [DispId(30)]
        void LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Unload all addins for the specified role and addintype for a client. This removes the assemblies from the memory.
        /// </summary>
        /// <param name="AddInType">AddIn type</param>
        /// <param name="RoleName">Role</param>
        /// <param name="ClientID">Client ID which is allowed to use the specified addins</param>
        [DispId(31)]
        void UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Free all temporary variables from the addin manager
        /// </summary>
        [DispId(32)]
        void CleanUp();

        /// <summary>
        /// Unload all loaded addins
        /// </summary>
        [DispId(33)]
        void UnloadAllAddIns();

        #endregion
    }

    /// <summary>
    /// Second version of the manager interface. The members shared with IAddInManager keep the same
    /// DispIds; DispIds 34 and 35 are new.
    /// </summary>
    [Guid("8D2718B5-90B5-4AC0-99C1-A25CE2CEFC9C")]
    public interface IAddInManager2
    {
        /// <summary>
        /// Version string
        /// </summary>
        [DispId(1)]
        string Version { get;}

        /// <summary>
        /// StorageManager which is used by file management routines
        /// </summary>
        [DispId(2)]
        IStorageManager StorageManager { get;}

        /// <summary>
        /// Connects the CID contents to the addin manager
        /// </summary>
        /// <param name="Controller">CID object containing bin and config data to be accessed.</param>
        /// <remarks>This must be called once before any other action can be done in the addin manager</remarks>
        [DispId(10)]
        void Connect(object Controller);

        /// <summary>
        /// Disconnects the current CID object from the addin manager
        /// </summary>
        [DispId(11)]
        void Disconnect();

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(20)]
        bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier);

        /// <summary>
        /// Same contract and DispId as in IAddInManager; parameters may be changed by the handler.
        /// </summary>
        [DispId(21)]
        object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(22)]
        ConstraintInfoList GetConstraints(string DocumentName);

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(23)]
        bool ExistsConstraint(string DocumentName, string ConstraintName);

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(24)]
        EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters);

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(25)]
        bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID);

        /// <summary>
        /// Same contract and DispId as in IAddInManager.
        /// </summary>
        [DispId(26)]
        object FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult);

        /// <summary>
        /// Load all addins for the specified role and addintype for a client
        /// </summary>
        /// <param name="AddInType">AddIn type</param>
        /// <param name="RoleName">Role</param>
        /// <param name="ClientID">Client ID which is allowed to use the specified addins</param>
        [DispId(30)]
        void LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Unload all addins for the specified role and addintype for a client. This removes the assemblies from the memory.
        /// </summary>
        /// <param name="AddInType">AddIn type</param>
        /// <param name="RoleName">Role</param>
        /// <param name="ClientID">Client ID which is allowed to use the specified addins</param>
        [DispId(31)]
        void UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID);

        /// <summary>
        /// Free all temporary variables from the addin manager
        /// </summary>
        [DispId(32)]
        void CleanUp();

        /// <summary>
        /// Unload all loaded addins
        /// </summary>
        [DispId(33)]
        void UnloadAllAddIns();

        /// <summary>
        /// Ask if a certain feature is available.
        /// </summary>
        /// <param name="feature">Feature string</param>
        /// <returns>Supported or not</returns>
        [DispId(34)]
        bool IsFeatureSupported(string feature);

        /// <summary>
        /// Retrieve a list of all document handled 
        /// </summary>
        /// <returns>List of all document handlers</returns>
        [DispId(35)]
        IDocumentInfo[] GetDocumentInfos();
    }

    /// <summary>
    /// Access to configured addins
    /// </summary>
    [Guid("25D7B330-B41C-4e63-9BE4-D2BFE82A3D6D")]
    public interface IDeployInfo
    {
        /// <summary>
        /// Type of the added described by this object
        /// </summary>
        EAddInType AddInType { get;}

        /// <summary>
        /// Name of the addin
        /// </summary>
        string AddInName { get;}

        /// <summary>
        /// File path were the addin file is physically stored on disk
        /// </summary>
        string AssemblySourcePath { get;}

        /// <summary>
        /// File path were the files are deployed to.
        /// </summary>
        string AssemblyDeployPath { get;}

        /// <summary>
        /// File information about all external files
        /// </summary>
        IExternalFileInfo[] ExternalFiles { get;}

        /// <summary>
        /// Size of assembly file
        /// </summary>
        Int64 AssemblySize { get;}

        /// <summary>
        /// Timestamp of assembly files
        /// </summary>
        DateTime AssemblyTimeStamp { get;}

        /// <summary>
        /// Check of this information is the same of the Info object which is specified via parameter
        /// </summary>
        /// <param name="TargetInfo">Target Deploy information</param>
        bool IsSameFileList(IDeployInfo TargetInfo);

        /// <summary>
        /// Determine how big the sum of all relevant file size is
        /// </summary>
        long GetSizeOfFileList();
    }

    /// <summary>
    /// Describes one document type handled by the add-ins, together with its constraints.
    /// </summary>
    [Guid("D2925F8B-6584-4e74-9B2C-F76C0E73B27E")]
    public interface IDocumentInfo
    {
        /// <summary>
        /// List of all available constraints
        /// </summary>
        ConstraintInfoList Constraints { get;}

        /// <summary>
        /// Document type name
        /// </summary>
        string Name { get;}
    }


    /// <summary>
    /// Access to external file information
    /// </summary>
    [Guid("0BD0253C-7E31-40d9-9955-FCC4E3834580")]
    public interface IExternalFileInfo
    {
        /// <summary>
        /// The external file name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// File path and name where the file is physically stored on disk
        /// </summary>
        string SourcePath { get;}

        /// <summary>
        /// File path and name were the file is deployed to.
        /// </summary>
        string DeployPath { get;}

        /// <summary>
        /// The file file size in bytes.
        /// </summary>
        Int64 FileSize { get; }

        /// <summary>
        /// The timestamp of the file.
        /// </summary>
        DateTime FileTimeStamp { get;}

        /// <summary>
        /// Determines if both objects refer to the same file
        /// </summary>
        /// <param name="TargetInfo">The information the current instance should be compared to</param>
        bool IsSameFile(IExternalFileInfo TargetInfo);
    }

    /// <summary>
    /// Access to configured document fields
    /// </summary>
    [Guid("F46E4370-C075-49cf-882B-698C9CBFD90F")]
    public interface IFieldInfo
    {
        /// <summary>
        /// Is the field not to be created in Output position?
        /// </summary>
        bool InOnly { get;}

        /// <summary>
        /// Is the field to be validated when running a verification?
        /// </summary>
        bool MustBeValid { get;}

        /// <summary>
        /// Fieldname
        /// </summary>
        string Name { get;}
    }

    /// <summary>
    /// Access to a configured constraint
    /// </summary>
    [Guid("B42B8B8F-80D2-49b6-AC49-CB6964B03CC3")]
    public interface IConstraintInfo
    {
        /// <summary>
        /// List of Fields on which the constraint works
        /// </summary>
        FieldInfoList Fields { get;}

        /// <summary>
        /// Method to call for execution of this constraint
        /// </summary>
        string MethodName { get;}

        /// <summary>
        /// Name of the constrain to check
        /// </summary>
        string Name { get;}

        /// <summary>
        /// Type of constraint (generating or validating)
        /// </summary>
        EConstraintType Type { get;}

        /// <summary>
        /// Priority for constraint (1 to n).
        /// </summary>
        int Priority { get;}
    }

    /// <summary>
    /// Access to configured constraints
    /// </summary>
    [Guid("62736178-2A44-4291-B253-324758A12278")]
    public interface IConstraintInfoList
    {
        /// <summary>
        /// Check if this cosntrain exists.
        /// </summary>
        bool Exists(string ConstraintName);

        /// <summary>
        /// Access via index
        /// </summary>
        ConstraintInfo this[int index] { get;}

        /// <summary>
        /// Access via name
        /// </summary>
        ConstraintInfo this[string index] { get;}
    }

    /// <summary>
    /// Access to configured constraints
    /// </summary>
    [Guid("FAE9B077-DFC6-40C9-B458-3963A7BC29E5")]
    public interface IConstraintInfoList2
    {
        /// <summary>
        /// Check if this cosntrain exists.
        /// </summary>
        bool Exists(string ConstraintName);

        /// <summary>
        /// Index-based access; this second list interface also exposes Count.
        /// </summary>
        ConstraintInfo this[int index] { get;}            //< access via index

        ConstraintInfo this[string index] { get;}         //< access via name

        int Count { get;}                                   //< count of all constraints
    }

    /// <summary>
    /// Access to configured document fields
    /// </summary>
    [Guid("D08D2D7A-13D0-4465-84C6-6AECE2C80C9F")]
    public interface IFieldInfoList
    {
        /// <summary>
        /// Check if a field is available
        /// </summary>
        /// <param name="FieldName">Field Name</param>
        bool Exists(string FieldName);

        /// <summary>
        /// Access over index
        /// </summary>
        FieldInfo this[int index] { get;}

        /// <summary>
        /// Access over name
        /// </summary>
        FieldInfo this[string index] { get;}
    }

    /// <summary>
    /// Access to configured document fields
    /// </summary>
    [Guid("467DD22E-18B5-4AB0-8209-D50A77704797")]
    public interface IFieldInfoList2
    {
        /// <summary>
        /// Check if a field is available
        /// </summary>
        /// <param name="FieldName">Field Name</param>
        bool Exists(string FieldName);

        /// <summary>
        /// Access over index
        /// </summary>
        FieldInfo this[int index] { get;}

        /// <summary>
        /// Access over name
        /// </summary>
        FieldInfo this[string index] { get;}

        /// <summary>
        /// Count is what this interface adds over IFieldInfoList, so callers can loop by index.
        /// </summary>
        int Count { get;}                //< count of fields
    }
}
