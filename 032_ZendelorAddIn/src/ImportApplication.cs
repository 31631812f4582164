namespace Zendelor.AddIn
{
    /// <summary>
    /// Host item for the Import stage. It adds factory methods for batch lists and a lookup of the
    /// running channel's configuration.
    /// </summary>
    [System.CLSCompliant(true)]
    public class ImportApplication : BaseApplication, IAddInApplication
    {

        /// <summary>
        /// Internal, so only the host assembly can create the host item.
        /// </summary>
        internal ImportApplication()
        {
            
        }
        

        /// <summary>
        /// returns a BatchList instance
        /// </summary>
        public Import.BatchList CreateImportBatchList()
        {
            return new Import.BatchList();
        }

        /// <summary>
        /// returns a BatchListItem instance
        /// </summary>
        public Import.BatchListItem CreateImportBatchListItem()
        {
            return new Import.BatchListItem();
        }

        /// <summary>
        /// returns a BatchListItem instance
        /// </summary>
        /// <param name="Id">initiates the ID property of the BatchListItem</param>
        /// <param name="DisplayName">initiates the DisplayName property of the BatchListItem</param>
        /// <param name="State">initiates the State property of the BatchListItem</param>
        public Import.BatchListItem CreateImportBatchListItem(string Id, string DisplayName, Import.EState State)
        {
            return new Import.BatchListItem(Id, DisplayName, State);
        }


        /// <summary>
        /// returns a ImportFilterList instance
        /// </summary>
        public Import.ImportFilterList CreateImportFilterList()
        {
            return new Import.ImportFilterList();
        }

        /// <summary>
        /// Finds this channel's add-in configuration by the suffix of the AppDomain's friendly
        /// name. For example, "Import_Channel_42" gives the key "42", which is compared with each
        /// VSTAAddInConfig Id as a string. Returns null when nothing matches.
        /// </summary>
        public BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig GetCurrentChannelConfiguration()
        {
            var fullname = System.AppDomain.CurrentDomain.FriendlyName;
            var configName="";
            // Without an underscore, configName stays empty and the whole friendly name is not
            // used as the key.
            if (fullname.Contains("_"))
            {
                // RemoveEmptyEntries drops empty pieces, so a trailing underscore does not produce
                // an empty key: "A_42_" still yields "42".
                var fullnameSplit = fullname.Split(new string[] { "_" }, System.StringSplitOptions.RemoveEmptyEntries);
                configName = fullnameSplit[fullnameSplit.Length - 1];
            }

            var configHandling = new BRAROZO.X4D.Import.Configuration.ConfigurationHandling(this.App.m_InternalCOMObject);
            if (configHandling == null)
                return null;

            if (configHandling.ImportConfigurations == null)
                return null;

            foreach (var impConfig in configHandling.ImportConfigurations)
            {
                // The exact type check skips subclasses of VSTAAddInConfig as well as other
                // configuration kinds.
                if (impConfig.GetType() == typeof(BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig))
                {
                    var cconfig = (BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig)impConfig;
                    // The first matching Id wins, so a duplicate Id after it is never returned.
                    if (cconfig.Id.ToString() == configName)
                        return cconfig;
                }
            }

            return null;
        }

        public new DCore.Controller App
        {
            get { return m_DCoreWrapper; }
        }

        /// <summary>
        /// Converts the wrapper's component to the Import view on every read.
        /// </summary>
        public new Import.Import Component
        {
            get { return m_DCoreWrapper.Component.ToImport(); }
        }

        /// <summary>
        /// Readable only while m_PreviousHandlerStateAccessAllowed is set; otherwise it throws
        /// System.Exception.
        /// </summary>
        public bool PreviousHandlerCalled
        {
            get
            {
                if (!m_PreviousHandlerStateAccessAllowed)
                {
                    throw new System.Exception("Access to previous handler state not allowed at this time");
                }
                return m_PreviousHandlerCalled;
            }
        }

        /// <summary>
        /// Guarded by the same flag; the value is untyped.
        /// </summary>
        public object PreviousHandlerResult
        {
            get
            {
                if (!m_PreviousHandlerStateAccessAllowed)
                {
                    throw new System.Exception("Access to previous handler state not allowed at this time");
                }
                return m_PreviousHandlerResult;
            }
        }
#if DCONTEXTENGINE // needs 050_DContextEngine, not in the build

        public ObjectFactory ObjectFactory
        {
            get { return m_ObjectFactory; }
        }
#endif

        #region IAddInApplication Members



        public virtual void OnAddInInitialized(EAddInStartMode StartMode)
        {

        }

        public virtual Import.BatchList OnGetBatchList()
        {
            // Null means the add-in supplies no batch list.
            return null;
        }

        public virtual Import.BatchListItem OnGetFirstBatch()
        {
            // Null means no first batch is offered.
            return null;
        }
        /// <summary>
        /// Is called by the Import component of ZENDELOR DVCoreEngine to import the batch specified by Id. 
        /// </summary>
        /// <param name="Id">The id of the batch to import.</param>
        /// <returns>An instance of EImportScriptResult. </returns>
        public virtual Import.EImportScriptResult OnImportBatch(string Id)
        {
            return Import.EImportScriptResult.eSuccess;
        }

        /// <summary>
        /// Is called by the Import component of ZENDELOR DVCoreEngine to delete the batch specified by Id. 
        /// </summary>
        /// <param name="Id">The id of the batch to delete.</param>
        /// <returns>An instance of EImportScriptResult. </returns>
        public virtual Import.EImportScriptResult OnDeleteBatch(string Id)
        {
            return Import.EImportScriptResult.eSuccess;
        }

        public virtual Import.EImportScriptResult OnImportError(int ErrNumber, string Id)
        {
            return Import.EImportScriptResult.eSuccess;
        }

        /// <summary>
        /// Is called by the Import component of ZENDELOR DVCoreEngine to make a few tasks before calling OnGetBatchList.
        /// </summary>
        /// <returns>An instance of EImportScriptResult.</returns>
        public virtual Import.EImportScriptResult OnInit()
        {
            return Import.EImportScriptResult.eSuccess;
        }

        public virtual Import.EImportScriptResult OnResumeImport()
        {
            return Import.EImportScriptResult.eSuccess;
        }

        public virtual Import.EImportScriptResult OnRollBack()
        {
            return Import.EImportScriptResult.eSuccess;
        }

        #endregion

        /// <summary>
        /// Returns IntPtr.Zero without a COM object. A non-zero pointer holds an added reference
        /// that the caller must release with Marshal.Release.
        /// </summary>
        internal System.IntPtr AppIntPtr
        {
            get
            {
                System.IntPtr returnValue = System.IntPtr.Zero;
                if (this.m_DCoreWrapper.m_InternalCOMObject != null)
                    returnValue = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(this.m_DCoreWrapper.m_InternalCOMObject);

                return returnValue;
            }
        }
        /// <summary>
        /// The cast assumes m_InternalCOMObject is non-null. A non-zero result holds a reference
        /// that the caller must release.
        /// </summary>
        internal System.IntPtr ComponentIntPtr
        {
            get
            {
                System.IntPtr returnValue = System.IntPtr.Zero;
                if (this.m_DCoreWrapper.m_InternalCOMObject.Component != null)
                    returnValue = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(this.m_DCoreWrapper.m_InternalCOMObject.Component);

                return returnValue;
            }
        }
    }
}
