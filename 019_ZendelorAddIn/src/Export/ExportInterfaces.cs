using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DRID;

#region Export Interfaces

namespace Zendelor.AddIn.Export
{
    /// <summary>
    /// Class holding lFlags and various other variables such as List object to access server shared memory, DCore object for database access etc.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Export
    {
        /// <summary>
        /// All members forward to this COM object. The finalizer clears this field.
        /// </summary>
        internal Zendelor.Export.Interop.Export m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public Export(Zendelor.Export.Interop.Export value)
        {
            // There are two constructors, so both the interface type and the coclass type can be
            // wrapped.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public Export(Zendelor.Export.Interop.ExportClass value)
        {
            // The coclass converts implicitly to the interface type stored in the field.
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Destructor.
        /// </summary>
        ~Export()
        {
            // Setting the field to null in a finalizer releases no COM reference by itself; the
            // runtime callable wrapper is freed only when it is itself collected.
            this.m_InternalCOMObject = null;
        } //end destructor

        /// <summary>
        /// returns the directory path of the calling ExportModule process (= Application path)
        /// </summary>
        public string AppPath
        {
            get
            {
                // The value is read from the COM object on every access.
                return this.m_InternalCOMObject.AppPath;
            }
        } //end AppPath

        /// <summary>
        /// GlobalVariables gives access to a global variable list object <see cref="Zendelor.AddIn.Export.GlobalVariables" /><br/>
        /// That variable list is available in all processes of the same project.
        /// </summary>
        public Zendelor.AddIn.Export.GlobalVariables GlobalVariables
        {
            get
            {
                // A null COM member gives null; otherwise a new wrapper is made on every get, so
                // wrapper identity is not stable.
                if (this.m_InternalCOMObject.GlobalVariables == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Export.GlobalVariables(this.m_InternalCOMObject.GlobalVariables);
            }
        } //end GlobalVariables

        /// <summary>
        /// ClientVariables gives access to a client variable list object <see cref="Zendelor.AddIn.Export.ClientVariables" /><br/>
        /// That variable list is available to all processes of the same project, and same client.
        /// </summary>
        public Zendelor.AddIn.Export.ClientVariables ClientVariables
        {
            get
            {
                // Same null rule as GlobalVariables.
                if (this.m_InternalCOMObject.ClientVariables == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Export.ClientVariables(this.m_InternalCOMObject.ClientVariables);
            }
        } //end ClientVariables

        /// <summary>
        /// Obtain an utility control object <see cref="Zendelor.AddIn.Export.Utils" /> to create specific COM objects in the stand-alone server (if available), for instance DCore.<br/>
        /// IMPORTANT NOTE: This Utils class is not available in the GUI process.
        /// </summary>
        public Zendelor.AddIn.Export.Utils Utils
        {
            get
            {
                // The summary says Utils is not available in the GUI process, so expect null there
                // and check for it.
                if (this.m_InternalCOMObject.Utils == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Export.Utils(this.m_InternalCOMObject.Utils);
            }
        } //end Utils

        /// <summary>
        /// Export process message control <see cref="Zendelor.AddIn.Export.SignalList" />
        /// </summary>
        public Zendelor.AddIn.Export.SignalList SignalList
        {
            get
            {
                // Each get reads the COM property and wraps it anew.
                if (this.m_InternalCOMObject.SignalList == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Export.SignalList(this.m_InternalCOMObject.SignalList);
            }
        } //end SignalList

        /// <summary>
        /// Rollback list control clas <see cref="Zendelor.AddIn.Export.List" />
        /// </summary>
        public Zendelor.AddIn.Export.List RollbackList
        {
            get
            {
                // RollbackList is returned as an Export.List, sharing that class's API.
                if (this.m_InternalCOMObject.RollbackList == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Export.List(this.m_InternalCOMObject.RollbackList);
            }
        } //end RollbackList

        /// <summary>
        /// System property. If true, BRAROZO  X4D will call the export batch state function for each signaled job individually. If false, BRAROZO X4D will ignore the signal list.
        /// </summary>
        public bool CheckBatchState
        {
            get
            {
                // The value is read straight from the COM object.
                return this.m_InternalCOMObject.CheckBatchState;
            }
            set
            {
                this.m_InternalCOMObject.CheckBatchState = value;
            }
        } //end CheckBatchState

        /// <summary>
        /// System property. Defines timeout value after which to retry an ongoing export process.
        /// </summary>
        public int RetryTimeout
        {
            get
            {
                // The units of the timeout are whatever the COM object uses; no conversion happens
                // here.
                return this.m_InternalCOMObject.RetryTimeout;
            }
            set
            {
                this.m_InternalCOMObject.RetryTimeout = value;
            }
        } //end RetryTimeout

        /// <summary>
        /// Filters print jobs to function calls involved in a client's request.
        /// </summary>
        public Zendelor.AddIn.DCore.FilterList JobFilter
        {
            get
            {
                // The COM value is cast to object[]; a value of another type throws
                // InvalidCastException before any conversion.
                return DCore.FilterList.CreateFromDCoreRepresentation((object[])this.m_InternalCOMObject.JobFilter);
            }
            set
            {
                // The filter is converted into the DCore representation before it is assigned to
                // the COM property.
                this.m_InternalCOMObject.JobFilter = DCore.FilterList.GetDCoreRepresentation(value);
            }
        } //end JobFilter

        /// <summary>
        /// Sorting list for print jobs to influence their order of processing.
        /// </summary>
        public Zendelor.AddIn.DCore.SortList JobSort
        {
            get
            {
                // Same object[] cast as JobFilter.
                return DCore.SortList.CreateFromDCoreRepresentation((object[])this.m_InternalCOMObject.JobSort);
            }
            set
            {
                // The sort list is converted into the DCore representation before it is assigned.
                this.m_InternalCOMObject.JobSort = DCore.SortList.GetDCoreRepresentation(value);
            }
        } //end JobSort

        /// <summary>
        /// Method SetExtendedProperty - replaceable, used in providing extensions specific to this application.
        /// </summary>
        public void SetExtendedProperty(string PropertyName, object Value)
        {
            // The property name and value are passed unconverted, unlike the SetValue methods,
            // which go through Converter.EnsureAllowedObjectType.
            this.m_InternalCOMObject.set_ExtendedProperty(PropertyName, Value);
        } //end SetExtendedProperty

        /// <summary>
        /// Gets a custom list by its name.
        /// </summary>
        /// <param name="Name">Name of the list.</param>
        /// <param name="bGlobal">True to get the global list.</param>
        /// <returns>Returns the list, or null if no list is available.</returns>
        public Zendelor.AddIn.Export.List GetCustomList(string Name, bool bGlobal)
        {
            // A null result from the COM object is mapped to null below rather than wrapped.
            Zendelor.Export.Interop.List result = this.m_InternalCOMObject.GetCustomList(Name, bGlobal);
            if (result == null)
            {
                return null;
            }
            return new Zendelor.AddIn.Export.List(result);
        } //end GetCustomList

        /// <summary>
        /// Sends IIF.Import message to all processes.
        /// </summary>
        /// <param name="sMessageText">The message text to be sent. Keep in mind that such
        /// messages are displayed as a popup in client applications.</param>
        /// <param name="MsgCategory">A member of the enumeration ELogPriority, currently can be
        /// lpData, lpInformation, lpWarning, lpError and lpDebug. Generally, use lpInformation.</param>
        /// <param name="sFunctionName">Optional. Functionname to be displayed with the message.</param>
        /// <remarks>For debugging purposes. Use DVAPI.LogMessenger to truely log messages to file
        /// or copy&amp;paste them.
        /// </remarks>
        public void SendLogMessage(
            string sMessageText,
            [System.Runtime.InteropServices.Optional] Zendelor.AddIn.DCore.ELogMsgCategory MsgCategory,
            [System.Runtime.InteropServices.Optional] string sFunctionName)
        {
            // An omitted MsgCategory arrives as the enum's zero value and an omitted sFunctionName
            // as null.
            this.m_InternalCOMObject.SendLogMessage(sMessageText, MsgCategory, sFunctionName);
            // The two assignments below only change the local parameter copies; the caller's
            // strings are unaffected.
            sMessageText = string.Empty;
            sFunctionName = string.Empty;
        } //end SendLogMessage

        /// <summary>
        /// Checks if a GUI is available (GUI only available if the export with GUI is installed initially).
        /// <para/>To determine the overall presence of GUI, do NOT use Process IDs since they might
        /// be changed even during runtime and read from the control files. Use this function instead.
        /// <para/>This is a convenience function that checks for a specific value in the control
        /// file's "Trusted"-section.
        /// <para/>If the GUI is active, this function returns false when the calling process is the GUI.
        /// To determine the ownership of the GUI, use the ProcessIDs.
        /// </summary>
        /// <returns>Boolean - true = GUI available (SRCONTRL.FILE Trusted [GUI_ACTIVE] == 1) , false = GUI not available.</returns>
        public bool HasGUI()
        {
            // The result is returned unchanged from the COM object.
            return this.m_InternalCOMObject.HasGUI();
        } //end HasGUI

        /// <summary>
        /// Collect, wait for finalizers, then collect again, so that objects freed by finalizers in
        /// the first pass, such as COM wrappers, are reclaimed in the second.
        /// </summary>
        private static void StartGarbageCollector()
        {
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            return;
        } //end StartGarbageCollector

        /// <summary>
        /// Checks document result for a document check result BRAROZO version 4.0 and higher and returns the result as a RID object.
        /// </summary>
        /// <param name="SuperDoc">Document to be exported</param>
        /// <returns>Returns a DRID object <see cref="Zendelor.AddIn.DRID.RID" /></returns>
        public Zendelor.AddIn.DRID.RID ProcessDocumentResult(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            // The COM method takes the document by ref as an object, so the interop object is
            // copied into a local that can be passed by reference.
            object SuperDocInterop = SuperDoc.m_InternalCOMObject;
            Zendelor.DRID.Interop.RID DRIDInterop = this.m_InternalCOMObject.ProcessDocumentResult(ref SuperDocInterop);
            // The local reference is cleared so that it does not keep the document's COM wrapper
            // reachable.
            SuperDocInterop = null;

            // A null COM result yields null rather than a RID wrapper around null.
            if (DRIDInterop != null)
            {
                Zendelor.AddIn.DRID.RID result = new DRID.RID(DRIDInterop);
                DRIDInterop = null;
                // Full garbage collection runs after every call to this method, which blocks until
                // pending finalizers finish.
                Zendelor.AddIn.Export.Export.StartGarbageCollector();
                return result;
            }
            else
            {
                Zendelor.AddIn.DRID.RID result = null;
                DRIDInterop = null;
                Zendelor.AddIn.Export.Export.StartGarbageCollector();
                return result;
            }
        } //end ProcessDocumentResult

        /// <summary>
        /// Obtains an image control object <see cref="Zendelor.AddIn.Export.Image" /> to process an
        /// image file. After obtaining a new image control object, the original object should be
        /// destroyed: objImage = Nothing
        /// </summary>
        public Zendelor.AddIn.Export.Image CreateImageControl()
        {
            // A null COM image control gives null rather than a wrapper.
            Zendelor.Export.Interop.Image result = this.m_InternalCOMObject.CreateImageControl();
            if (result == null)
            {
                return null;
            }
            return new Zendelor.AddIn.Export.Image(result);
        } //end CreateImageControl
    } //end class Export

    /// <summary>
    /// Generic global variable list to be used to save variables between function calls for the same project.<see cref="Zendelor.AddIn.Export.Export" />
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class GlobalVariables
    {
        /// <summary>
        /// Variables are stored in this COM object, which the summary describes as shared for the
        /// same project.
        /// </summary>
        internal Zendelor.Export.Interop.GlobalVariables m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public GlobalVariables(Zendelor.Export.Interop.GlobalVariables value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public GlobalVariables(Zendelor.Export.Interop.GlobalVariablesClass value)
        {
            // The coclass converts implicitly to the stored interface type.
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Gets a value from the list.
        /// </summary>
        /// <param name="sValueName">Variable name.</param>
        /// <returns>Returns the variable content. If the variable does not exist, the value is empty.</returns>
        public object GetValue(string sValueName)
        {
            // A missing variable gives the empty value described above, not an exception.
            return this.m_InternalCOMObject.GetValue(sValueName);
        } //end GetValue

        /// <summary>
        /// Sets a value.
        /// </summary>
        /// <param name="sValueName">The name of the value to set. If a value with the specified
        /// name already exists, it will be overwritten.</param>
        /// <param name="ValueContent">Desired variable content.</param>
        public void SetValue(string sValueName, object ValueContent)
        {
            // Values are passed through Converter.EnsureAllowedObjectType before they are stored.
            this.m_InternalCOMObject.SetValue(sValueName, Converter.EnsureAllowedObjectType(ValueContent));
        } //end SetValue

        /// <summary>
        /// Removes a value.
        /// </summary>
        /// <param name="sValueName">The name of the value to remove.</param>
        public void RemoveValue(string sValueName)
        {
            // The name is passed through unchanged.
            this.m_InternalCOMObject.RemoveValue(sValueName);
        } //end RemoveValue
    } //end class GlobalVariables

    /// <summary>
    /// Generic client variable list to be used to save variables between function calls for the same client both in server processes and in GUI<see cref="Zendelor.AddIn.Export.Export" />
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class ClientVariables
    {
        /// <summary>
        /// Values here are per client, or global when the client id is -1.
        /// </summary>
        internal Zendelor.Export.Interop.ClientVariables m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public ClientVariables(Zendelor.Export.Interop.ClientVariables value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public ClientVariables(Zendelor.Export.Interop.ClientVariablesClass value)
        {
            // The coclass converts implicitly to the stored interface type.
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Gets a value.
        /// </summary>
        /// <param name="sValueName">The name of the value to get.</param>
        /// <param name="lClientID">Optional. If specified, the value will be read for the specified client.<br/>
        /// If not specified or equal to -1, the global value will be read.
        /// </param>
        /// <returns>Returns the value. If the variable does not exist, the value is empty.</returns>
        public object GetValue(string sValueName, int lClientID = -1)
        {
            // The default -1 reads the global value rather than a client-specific one.
            return this.m_InternalCOMObject.GetValue(sValueName, lClientID);
        } //end GetValue

        /// <summary>
        /// Sets a value.
        /// </summary>
        /// <param name="sValueName">The name of the value to set. If a value with the specified name already exists, it will be overwritten.</param>
        /// <param name="ValueContent">The value to set.</param>
        /// <param name="lClientID">Optional. If specified, the value will be set for the specified client.<br/>
        /// If not specified or equal to -1, the value will be set globally and will be visible to every client.
        /// </param>
        public void SetValue(string sValueName, object ValueContent, int lClientID = -1)
        {
            // Values are converted as in GlobalVariables; with lClientID -1 the value becomes
            // visible to every client.
            this.m_InternalCOMObject.SetValue(sValueName, Converter.EnsureAllowedObjectType(ValueContent), lClientID);
        } //end SetValue

        /// <summary>
        /// Removes a value.
        /// </summary>
        /// <param name="sValueName">The name of the value to remove.</param>
        /// <param name="lClientID">Optional. The client the value belongs to; -1 for the global value.</param>
        public void RemoveValue(string sValueName, int lClientID = -1)
        {
            // With the default -1 this targets the global value.
            this.m_InternalCOMObject.RemoveValue(sValueName, lClientID);
        } //end RemoveValue
    } //end class ClientVariables

    /// <summary>
    /// Client list, used primarily in meta data selections.<see cref="Zendelor.AddIn.Export.Export" />
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class List
    {
        /// <summary>
        /// Same field layout as the import List, but this wraps the export interop type.
        /// </summary>
        internal Zendelor.Export.Interop.List m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public List(Zendelor.Export.Interop.List value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public List(Zendelor.Export.Interop.ListClass value)
        {
            // The coclass converts implicitly to the stored interface type.
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Adds an item to the list<br/>
        /// <para/>The List class holds the items as a database. The items consist of several fields (if an item does not use a specific field, it simply leaves it blank).<br/>
        /// <para/>Use SetValue to configure a single field of an existing item, or the SetValues function to configure all fields of an existing item at once.<br/>
        /// <para/>IMPORTANT NOTE: This function writes directly to the shared memory of the list. It does not return the packet list as hint to BRAROZO X4D.
        /// </summary>
        /// <param name="Action">Action field.</param>
        /// <param name="State">State field.</param>
        /// <param name="sParam1">First string parameter.</param>
        /// <param name="sParam2">Second string parameter.</param>
        /// <param name="lParam1">First long parameter.</param>
        /// <param name="lParam2">Second long parameter.</param>
        /// <param name="Description">Describes what process has to be done with this item.</param>
        /// <param name="ClientID">Client ID, if blank or -1, the item gets assigned to all clients and processes.</param>
        /// <returns>The index of the list item is returned.</returns>
        public int AddItem(
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int Action,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int State,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam1,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description,
            int ClientID = -1)
        {
            // The arguments are positional and in Action-then-State order; SetValues uses State
            // then Action.
            return this.m_InternalCOMObject.AddItem(Action, State, sParam1, sParam2, lParam1, lParam2, Description, ClientID);
        } //end AddItem

        /// <summary>
        /// Directly assigns the specified lFlags to all list fields.
        /// </summary>
        /// <param name="RowId">Unique RowId of the item to be changed.</param>
        /// <param name="State">Item's state.</param>
        /// <param name="Action">Action.</param>
        /// <param name="sParam1">String value to be stored in the item's sParam1 field.</param>
        /// <param name="sParam2">String value to be stored in the item's sParam2 field.</param>
        /// <param name="lParam1">Integer value to be stored in the item's lParam1 field.</param>
        /// <param name="lParam2">Integer value to be stored in the item's lParam2 field.</param>
        /// <param name="Description">Item description.</param>
        /// <param name="ClientID">Client who owns the item.</param>
        public void SetValues(
            int RowId,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int State,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int Action,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam1,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description,
            int ClientID = -1)
        {
            // Note the State-then-Action order, which matches the COM signature.
            this.m_InternalCOMObject.SetValues(RowId, State, Action, sParam1, sParam2, lParam1, lParam2, Description, ClientID);
        } //end SetValues

        /// <summary>
        /// Removes an item from the list.
        /// </summary>
        /// <param name="RowId">The RowId is the return value of the AddItem method, or the RowId-value returned by the Find function.</param>
        public void DeleteItem(int RowId)
        {
            this.m_InternalCOMObject.DeleteItem(RowId);
        } //end DeleteItem

        /// <summary>
        /// Assigns a new value to a list field.
        /// </summary>
        /// <param name="RowId">the index of the item (always the first value returned by the Find method).</param>
        /// <param name="eParamName">eParamName, identifying the field to be changed.</param>
        /// <param name="eParamValue">The new value to be assigned.</param>
        public void SetValue(int RowId, Zendelor.AddIn.Export.EFieldName eParamName, object eParamValue)
        {
            // The value is checked by Converter.EnsureAllowedObjectType before it is written.
            this.m_InternalCOMObject.SetValue(RowId, eParamName, Converter.EnsureAllowedObjectType(eParamValue));
        } //end SetValue

        /// <summary>
        /// Reads a specific field of a List item.
        /// </summary>
        /// <param name="RowId">the first number returned by the Find method</param>
        /// <param name="eParamName">The value specifying the field to be read (integer fields will be returned as long values, string fields as strings)</param>
        public object GetValue(int RowId, Zendelor.AddIn.Export.EFieldName eParamName)
        {
            // The raw COM value is returned for the caller to cast.
            return this.m_InternalCOMObject.GetValue(RowId, eParamName);
        } //end GetValue

        /// <summary>
        /// Finds all items matching the conditions specified in the aFilter array.<see cref="Zendelor.AddIn.Export.ExportFilterList" />
        /// </summary>
        /// <param name="Filter">The filter conditions.</param>
        /// <returns>one Action/VarLong per item found, and that matches to the filter the items are sorted by the first field criterion of the filter array</returns>
        public int[] Find(Zendelor.AddIn.Export.ExportFilterList Filter)
        {
            // The variant result is converted to int[] RowIds by Converter.
            return Converter.ConvertVariantToIntArray(this.m_InternalCOMObject.Find(Filter.GetDCoreRepresentation()));
        } //end Find

        /// <summary>
        /// Gets the number of packets in the list.
        /// </summary>
        /// <param name="ClientID">(Optional) If specified, only the number of items in this list with the specified ClientID will be returned.</param>
        /// <returns>Returns the number of entries in the list(or subset).</returns>
        public int GetListCount(int ClientID = -1)
        {
            // With the default -1, no client restriction is passed.
            return this.m_InternalCOMObject.GetListCount(ClientID);
        } //end GetListCount
    } //end class List

    /// <summary>
    /// Signal list, the export process interface object for the message dictionary call.<see cref="Zendelor.AddIn.Export.Export" />
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class SignalList
    {
        /// <summary>
        /// BatchId strings are the keys for every member below.
        /// </summary>
        internal Zendelor.Export.Interop.SignalList m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public SignalList(Zendelor.Export.Interop.SignalList value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Destructor.
        /// </summary>
        [System.CLSCompliant(false)]
        ~SignalList()
        {
            // Clearing the field in the finalizer does not release the COM object by itself.
            this.m_InternalCOMObject = null;
        } //end destructor

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public SignalList(Zendelor.Export.Interop.SignalListClass value)
        {
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Fills in a new item into the signal list.
        /// </summary>
        /// <param name="BatchId">Specify the BatchId of the item you are out for.</param>
        /// <param name="SignalState">(Optional) Set the state the signal has been stated.</param>
        /// <param name="BatchName">(Optional) Set the batch's name.</param>
        /// <param name="sParam1">(Optional) Set first byte string.</param>
        /// <param name="sParam2">(Optional) Set second byte string.</param>
        /// <param name="lParam1">(Optional) Set first integer.</param>
        /// <param name="lParam2">(Optional) Set second integer.</param>
        /// <param name="Description">(Optional) Set description text.</param>
        public int CreateItem(
            string BatchId,
            [System.Runtime.InteropServices.Optional] EExportSignalState SignalState,
            [System.Runtime.InteropServices.Optional] string BatchName,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional] int lParam1,
            [System.Runtime.InteropServices.Optional] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description)
        {
            // The trailing null fills the ninth COM parameter, which this wrapper does not expose.
            // Omitted integers arrive as 0 here, not -1 as in List.
            return this.m_InternalCOMObject.CreateItem(BatchId, SignalState, BatchName, sParam1, sParam2, lParam1, lParam2, Description, null);
        } //end CreateItem

        /// <summary>
        /// Sets the values of an existing item in the signal list.
        /// </summary>
        /// <param name="BatchId">Specify the BatchId of the item you are out for.</param>
        /// <param name="SignalState">(Optional) Set the state the signal has been stated.</param>
        /// <param name="BatchName">(Optional) Set the batch's name.</param>
        /// <param name="sParam1">(Optional) Set first byte string.</param>
        /// <param name="sParam2">(Optional) Set second byte string.</param>
        /// <param name="lParam1">(Optional) Set first integer.</param>
        /// <param name="lParam2">(Optional) Set second integer.</param>
        /// <param name="Description">(Optional) Set description text.</param>
        public void SetValues(
            string BatchId,
            [System.Runtime.InteropServices.Optional] EExportSignalState SignalState,
            [System.Runtime.InteropServices.Optional] string BatchName,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional] int lParam1,
            [System.Runtime.InteropServices.Optional] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description)
        {
            // Same ninth null argument and 0 defaults as CreateItem.
            this.m_InternalCOMObject.SetValues(BatchId, SignalState, BatchName, sParam1, sParam2, lParam1, lParam2, Description, null);
        } //end SetValues

        /// <summary>
        /// Gets the state of a signal item.
        /// </summary>
        /// <param name="BatchId">Batch parameter specifying which batch the method applies to.</param>
        /// <returns>Returns the state value of the item. Possible values are:
        /// <para/>1 = SS_STARTED
        /// <para/>2 = SS_ACKNOWLEDGED
        /// <para/>4 = SS_FINISHED
        /// <para/>8 = SS_ROLLBACK
        /// </returns>
        public Zendelor.AddIn.Export.EExportSignalState GetState(string BatchId)
        {
            // The state enum is returned as the COM object reports it.
            return (EExportSignalState)this.m_InternalCOMObject.GetState(BatchId);
        } //end GetState

        /// <summary>
        /// Sets the state of a signal item.
        /// </summary>
        /// <param name="BatchId">Batch parameter specifying which batch the method applies to.</param>
        /// <param name="SignalState">Value to set. Possible values are:
        /// <para/>1 = SS_STARTED
        /// <para/>2 = SS_ACKNOWLEDGED
        /// <para/>4 = SS_FINISHED
        /// <para/>8 = SS_ROLLBACK
        /// </param>
        public void SetState(string BatchId, Zendelor.AddIn.Export.EExportSignalState SignalState)
        {
            // The documented states are bit values 1, 2, 4 and 8; the wrapper passes any enum
            // value through.
            this.m_InternalCOMObject.SetState(BatchId, SignalState);
        } //end SetState

        /// <summary>
        /// Modifies or queries a signal list item by specifying a specific signal field to be addressed with the enumeration ESignalAttribute.
        /// </summary>
        /// <param name="BatchId">Torn "Binary Large Object" to refer to.</param>
        /// <param name="eParamName">Specific field of the signal signal list item.</param>
        /// <param name="ParamValue">Desired value to be set.</param>
        public void SetValue(string BatchId, Zendelor.AddIn.Export.ESignalAttribute eParamName, object ParamValue)
        {
            // The value is passed through Converter.EnsureAllowedObjectType before it is written.
            this.m_InternalCOMObject.SetValue(BatchId, eParamName, Converter.EnsureAllowedObjectType(ParamValue));
        } //end SetValue

        /// <summary>
        /// Modifies or queries a signal list item by specifying a specific signal field to be
        /// addressed with the enumeration ESignalAttribute.<see cref="ESignalAttribute" />
        /// </summary>
        /// <param name="BatchId">Torn "Binary Large Object" to refer to.</param>
        /// <param name="eParamName">Specific field of the signal signal list item.</param>
        /// <returns>Returns specific signal depending on BatchId and eParamName.
        /// Returns a value from the signal list. For parameters and value assignments, see SetValue.</returns>
        public object GetValue(string BatchId, Zendelor.AddIn.Export.ESignalAttribute eParamName)
        {
            // The raw COM value is returned for the caller to cast.
            return this.m_InternalCOMObject.GetValue(BatchId, eParamName);
        } //end GetValue

        /// <summary>
        /// Removes a item from BRAROZO X4D's signal list in order to accquire the acknowledgement of the export process, freeing the processor for the BRAROZO X4D Export process.
        /// <para/>Remove items from the queue that rest there for BRAROZO X4D to recognize their consumption by the export process.<br/>
        /// An export module based on DVSTA creates the signal list automatically. DVSTA's standard implementation checks whether a signal
        /// item in the signal list has been consumed and removes it. This task must be done by the export function. In this function, you
        /// must call the method that removes the signal item in the signal list.
        /// <para/>A typical code sample is as follows:
        /// iRet = Module.Signal.iErrorCode
        /// <para/>Call Module.SignalList.RemoveItem(Module.SignalBlobId) ' Removes signal item in the signal list
        /// </summary>
        /// <param name="BatchId">The unique identifier for this item.</param>
        public void RemoveItem(string BatchId)
        {
            // Per the summary, the export function must remove each consumed signal item itself.
            this.m_InternalCOMObject.RemoveItem(BatchId);
        } //end RemoveItem

        /// <summary>
        /// Gets the number of packets in the list.
        /// <para/>The method returns the current number of packets in the list.
        /// <para/>A typical code sample is as follows:
        /// ' please ensure the local routine with the iCount$ parameter
        /// ' has been declared e.g. in DVstaAddIn.Bas and is used to obtain
        /// ' the number of elements in the signal list.
        /// Function GetSignalCount(BatchId As String, lCount As Long) As Long
        ///
        /// GetSignalCount = Module.SignalList.GetListCount()
        ///
        /// End Function
        /// </summary>
        /// <returns>The count of packets in the list.</returns>
        public int GetListCount()
        {
            // No client filter applies here, unlike List.GetListCount.
            return this.m_InternalCOMObject.GetListCount();
        } //end GetListCount

        /// <summary>
        /// Finds all items in the signal list matching the conditions specified in the aFilter array.
        /// <para/>The BatchIds are accompanied by binary message objects and thus sorted by their order of
        /// appearance in the signal list.
        /// <para/>The IDs are sorted after their entering order into the signal list. If there is slightly
        /// more than only one item in the signal list, only the sequence of the sent messages is guaranteed.
        /// </summary>
        /// <param name="Filter">The filter conditions.</param>
        /// <returns>The BatchIds of the matching items.</returns>
        public string[] Find(Zendelor.AddIn.Export.ExportFilterSignalList Filter)
        {
            // Signal items are keyed by string BatchIds, so the variant result is converted to
            // string[] rather than int[].
            return Converter.ConvertVariantToStringArray(this.m_InternalCOMObject.Find(Filter.GetDCoreRepresentation()));
        } //end Find
    } //end class SignalList

    /// <summary>
    /// Utilities class for Export Process, e.g. creating COM classes.<see cref="Zendelor.AddIn.Export.Export" />
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Utils
    {
        /// <summary>
        /// This wraps the export-side Utils COM object.
        /// </summary>
        internal Zendelor.Export.Interop.Utils m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public Utils(Zendelor.Export.Interop.Utils value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public Utils(Zendelor.Export.Interop.UtilsClass value)
        {
            // The coclass converts implicitly to the stored interface type.
            this.m_InternalCOMObject = value;
        } //end constructor

        /// <summary>
        /// Determines the bit depth of an image file.
        /// </summary>
        /// <param name="FileName">Name of image file to be analyzed.</param>
        /// <returns>Value of bit depth.<br/>
        /// Returns the bit depth of the file or -1 if the file is invalid.</returns>
        public int GetImageFormatInfo(string FileName)
        {
            // The documentation says -1 is returned for an invalid file; the value is passed
            // through here without a check.
            return this.m_InternalCOMObject.GetImageFormatInfo(FileName);
        } //end GetImageFormatInfo

        /// <summary>
        /// Determines the number of the pages of an image file.
        /// </summary>
        /// <param name="FileName">Name of image file to be analyzed.</param>
        /// <returns>Value of page count.<br/>
        /// Returns the number of pages of the file.</returns>
        public short GetImagePageCount(string FileName)
        {
            // The page count is passed through as a short.
            return this.m_InternalCOMObject.GetImagePageCount(FileName);
        } //end GetImagePageCount

        /// <summary>
        /// Loads a parameter from a Windows formatted ini file (uses Windows function GetPrivateProfileString)
        /// </summary>
        /// <param name="Section">Name of the section where the key is located.</param>
        /// <param name="key">The key name to be searched for in the specified section.</param>
        /// <param name="DEFAULT">A default value to return if no matching key can be found.</param>
        /// <param name="INIFile">The full name, including path to the ini file</param>
        /// <returns>Returns a string. If the function fails, the DEFAULT value is returned.</returns>
        public string GetIniString(string Section, string key, string DEFAULT, string INIFile)
        {
            // On failure the documented result is the DEFAULT argument, so that value cannot be
            // used to tell a stored value from a missing key.
            return this.m_InternalCOMObject.GetIniString(Section, key, DEFAULT, INIFile);
        } //end GetIniString

        /// <summary>
        /// Write a parameter to a Windows formatted ini file (uses Windows function WritePrivateProfileString)
        /// </summary>
        /// <param name="Section">Name of the section where the key is located.</param>
        /// <param name="key">The key name to be searched for in the specified section.</param>
        /// <param name="Value">The value to set.</param>
        /// <param name="INIFile">The full name, including path to the ini file</param>
        /// <returns>Returns the value written or an empty string if an error occurred.</returns>
        public string WriteIniString(string Section, string key, string Value, string INIFile)
        {
            // An empty result signals an error, which cannot be told apart from writing an empty
            // Value.
            return this.m_InternalCOMObject.WriteIniString(Section, key, Value, INIFile);
        } //end WriteIniString
    } //end class Utils
} //end namespace Zendelor.AddIn.Export
#endregion Export Interfaces
