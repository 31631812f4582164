namespace Zendelor.AddIn
{
    /// <summary>
    /// Host item for the Verify stage. Each virtual On* handler is a default that a Verify add-in
    /// overrides. The defaults do nothing, or return the value that lets the engine go on with its
    /// own behaviour.
    /// </summary>
    [System.CLSCompliant(true)]
    public class VerifyApplication : BaseApplication, IAddInApplication
    {
        /// <summary>
        /// Internal, so only the host assembly can create the host item; add-ins receive it and do
        /// not construct it.
        /// </summary>
        internal VerifyApplication()
        {

        }


        public Verify.DBDialogConfig CreateVerifyDBDialogConfig()
        {
            return new Verify.DBDialogConfig();
        }

        /// <summary>
        /// 'new' hides the base member and exposes the same wrapper typed as DCore.Controller.
        /// </summary>
        public new DCore.Controller App
        {
            get { return m_DCoreWrapper; }
        }

        /// <summary>
        /// Converts the wrapper's component to the Verify view on every read, so each access goes
        /// through ToVerify again.
        /// </summary>
        public new Verify.VerifyCore Component
        {
            get { return m_DCoreWrapper.Component.ToVerify(); }
        }

        /// <summary>
        /// Readable only while the host has set m_PreviousHandlerStateAccessAllowed. Outside that
        /// window it throws System.Exception, so read it only inside a handler call where the host
        /// allows it.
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
        /// Guarded by the same flag as PreviousHandlerCalled. The value is an untyped object, so
        /// the reader must know which handler produced it.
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

        public virtual void OnChangeUILanguage()
        {

        }

        /// <summary>
        /// Returning true lets the field be created; an override returns false to refuse it.
        /// </summary>
        public virtual bool OnCreateField(string FieldName)
        {
            return true;
        }

        public virtual void OnDocEnter()
        {

        }

        public virtual void OnDocExit(bool DocCheck)
        {

        }

        public virtual void OnEndNavigation(Verify.ENavigationMode Mode)
        {

        }

        public virtual void OnExit()
        {

        }

        public virtual void OnFieldActivated(Verify.Control FieldControl)
        {

        }

        public virtual void OnFieldChange(Verify.Control FieldControl)
        {

        }

        public virtual Verify.EReturnValue OnFieldExit(DRID.Field Field)
        {
            // vfNormal lets the engine leave the field as usual.
            return Verify.EReturnValue.vfNormal;
        }

        public virtual string[] OnFieldGetCompletions(DRID.Field Field)
        {
            // An empty array, not null, so callers can enumerate the result without a null check.
            return new string[] { };
        }

        public virtual string OnGetDocumentDisplayName(string DocumentName)
        {
            // The default is an empty string rather than null.
            return "";
        }

        public virtual string OnGetFieldDisplayName(string FieldName)
        {
            return "";
        }

        public virtual void OnGroupCreated()
        {

        }

        public virtual void OnImageRotated(DCore.Sheet sender, Verify.OnImageRotatedEventArgs e)
        {

        }
        public virtual void OnJobCancel()
        {

        }

        public virtual void OnJobCommit()
        {

        }

        public virtual void OnJobListPrepare(LibDGraph2.DGraph Graph)
        {

        }

        public virtual void OnJobLoad()
        {

        }

        public virtual Verify.EReturnValue OnLeaveIncompleteDoc()
        {
            // vfNormal lets the engine leave the incomplete document as usual.
            return Verify.EReturnValue.vfNormal;
        }

        public virtual Verify.EReturnValue OnLeaveIncompleteJob()
        {
            return Verify.EReturnValue.vfNormal;
        }

        public virtual Verify.EReturnValue OnLeaveSuperDoc(DCore.SuperDoc Superdoc)
        {
            return Verify.EReturnValue.vfNormal;
        }

        public virtual void OnMouseClick(int x, int y)
        {

        }

        public virtual void OnMouseClickEx(int x, int y, Verify.EKeyShift Flags)
        {

        }

        public virtual Verify.EPeekTextReturnValue OnPeekText(Verify.Control sender, Verify.OnPeekTextEventArgs e)
        {
            // ptRvDefault hands the text back to the engine's default handling.
            return Verify.EPeekTextReturnValue.ptRvDefault;
        }

        public virtual Verify.DBDialogConfig OnPrepareDBSearch(DRID.Field Field)
        {
            // Null means no database search dialog configuration is supplied for this field.
            return null;
        }

        public virtual void OnPrepareDocEnter(DCore.SuperDoc Superdoc, bool Rebuild)
        {

        }

        public virtual Verify.EPrepareFieldCompletionReturnValue OnPrepareFieldCompletions(Verify.Control sender, Verify.OnPrepareFieldCompletionsEventArgs e)
        {
            return Verify.EPrepareFieldCompletionReturnValue.vfFcRvDefault;
        }

        public virtual bool OnSelectImageRect(Verify.Rect Rect)
        {
            // Returning true accepts the selected rectangle.
            return true;
        }

        public virtual bool OnSelectImageRectEx(Verify.Rect Rect, Verify.EKeyShift Flags)
        {
            return true;
        }

        public virtual void OnSelectRow(DRID.Field Field, int Row)
        {

        }

        public virtual void OnStart()
        {

        }

        public virtual void OnSuperDocSelected(DCore.SuperDoc Superdoc)
        {

        }

        public virtual void OnAddTableRow(int RowIndex)
        {

        }

        public virtual void OnDeleteTableRow(int RowIndex)
        {

        }

        #endregion

        /// <summary>
        /// Returns IntPtr.Zero when there is no COM object. Otherwise it returns an IUnknown
        /// pointer from Marshal.GetIUnknownForObject, which carries an added reference that the
        /// caller must balance with Marshal.Release.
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
        /// The cast runs before any null check, so m_InternalCOMObject must be non-null here. The
        /// Component property is read twice, and each non-zero result carries a reference that the
        /// caller must release.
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
