namespace Zendelor.AddIn
{
    /// <summary>
    /// Host item for the Export stage. The default handlers all return esuccess, so an add-in
    /// overrides only the steps it needs.
    /// </summary>
    [System.CLSCompliant(true)]
    public class ExportApplication: BaseApplication, IAddInApplication
    {

       

        /// <summary>
        /// Internal, so only the host assembly can create the host item.
        /// </summary>
        internal ExportApplication()
        {
            
        }

        public Export.ExportFilterSignalList CreateExportFilterSignalList()
        {
            return new Export.ExportFilterSignalList();
        }
        public Export.ExportFilterList CreateExportFilterList()
        {
            return new Export.ExportFilterList();
        }


        /// <summary>
        /// Unlike the Verify and Import host items, this has no 'new' modifier, yet it exposes the
        /// same wrapper.
        /// </summary>
        public DCore.Controller App
        {
            get { return m_DCoreWrapper; }
        }

        public Export.Export Component
        {
            // Converts the wrapper's component to the Export view on every read.
            get { return m_DCoreWrapper.Component.ToExport(); }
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

        public virtual Export.EExportScriptResult OnBatchFinished(DCore.SuperDoc Batch)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnCleanUp(string BatchId, string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnExportBatch(string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
        }

        /// <summary>
        /// LastCallFunc names the handler that failed. By default esuccess is returned for every
        /// error.
        /// </summary>
        public virtual Export.EExportScriptResult OnExportError(Export.EFailedEvent LastCallFunc, string BatchId, int ErrNumber, string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnFindAcceptedBatches(string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnInitClient(int ClientID, string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnResumeExport(string BatchId)
        {
            return Export.EExportScriptResult.esuccess;
        }

        public virtual Export.EExportScriptResult OnRollBack(string BatchId, bool Delete, string ResultDescription)
        {
            return Export.EExportScriptResult.esuccess;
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
