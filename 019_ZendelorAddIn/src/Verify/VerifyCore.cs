/*
 * Wraps the main Verify object for add-in code. It exposes language, job and batch state, the
 * current document, page and region, and the Navigator, TreeView, ImageView, EditView and
 * VerifyUtilities sub-objects, along with image-type visibility, menus, printing and message or
 * input dialogs. Most members pass straight to m_InternalCOMObject: object results are wrapped in
 * a new AddIn wrapper on each read, and wrapper arguments are unwrapped, with null mapped to null.
 * The constructor reads the engine's Version to build a FeatureIndex, which IsFeatureSupported
 * combines with the engine's own answer. CurrentDocument, CurrentRegion and CurrentPage route
 * their result through MarshalHelper when the engine object is not a COM object.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.Verify.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class VerifyCore
    {
        internal IVerifyCore m_InternalCOMObject;

        /// <summary>
        /// Built during construction from the engine's version. IsFeatureSupported dereferences it
        /// without a null check.
        /// </summary>
        private Zendelor.AddIn.AddInManager.FeatureIndex m_FeatureIndex = null;

        [System.CLSCompliant(false)]
        public VerifyCore(IVerifyCore value)
        {
            WrapperList.AddToList(value, "VerifyCore");
            m_InternalCOMObject = value;
            if (m_FeatureIndex == null)
            {
                System.Version version = new System.Version(m_InternalCOMObject.Version);
                m_FeatureIndex = new Zendelor.AddIn.AddInManager.FeatureIndex("VerifyCore", version);
            }
            //this feature was added with version 3.0.27.157
            m_FeatureIndex.Register("IsFeatureSupported", "3.0.27.157");
        }

        //***********************************************
        //Language
        //***********************************************
        public int LanguageID
        {
            get
            {
                return m_InternalCOMObject.LanguageID;
            }
        }

        //***********************************************
        //State
        //***********************************************
        public bool Canceled
        {
            get
            {
                return this.m_InternalCOMObject.Canceled;
            }
            set
            {
                this.m_InternalCOMObject.Canceled = value;
            }
        }

        public Zendelor.AddIn.DCore.Document CurrentDocument
        {
            get
            {
                // The engine property is read once for this null check and again below, so a null
                // current document gives null.
                if(m_InternalCOMObject.CurrentDocument == null)
                    return null;

                Zendelor.DCore.Interop.Document comObj;
                // If the engine object is itself a COM object, its CurrentDocument is used as
                // returned. Otherwise the result first goes through
                // MarshalHelper.GetValidCOMObject<Document>. CurrentRegion and CurrentPage follow
                // the same pattern.
                if (Zendelor.AddIn.MarshalHelper.IsCOMObject(this.m_InternalCOMObject))
                    comObj = this.m_InternalCOMObject.CurrentDocument;
                else
                    comObj = Zendelor.AddIn.MarshalHelper.GetValidCOMObject<Zendelor.DCore.Interop.Document>(this.m_InternalCOMObject.CurrentDocument);

                return new Zendelor.AddIn.DCore.Document(comObj);
            }
            set
            {
                // Null clears the engine's current document; otherwise the wrapper's inner engine
                // object is passed.
                if (value == null)
                {
                    this.m_InternalCOMObject.CurrentDocument = null;
                    return;
                }

                this.m_InternalCOMObject.CurrentDocument = value.m_InternalCOMObject;
            }
        }

        public EVerifyMode VerifyMode
        {
            get
            {
                // Numeric casts between the AddIn and interop EVerifyMode, so members match by
                // value only.
                return (EVerifyMode)this.m_InternalCOMObject.VerifyMode;
            }
            set
            {
                this.m_InternalCOMObject.VerifyMode = (Zendelor.Verify.Interop.EVerifyMode)value;
            }
        }

        //***********************************************
        //Object references
        //***********************************************
        public Navigator Navigator
        {
            get
            {
                // Navigator, TreeView, ImageView and EditView each read the engine property twice
                // and build a fresh wrapper on every access. Two reads are therefore different
                // objects, and each construction calls WrapperList.AddToList again.
                if ((this.m_InternalCOMObject.Navigator == null))
                    return null;

                return new Navigator(this.m_InternalCOMObject.Navigator);
            }
        }

        public TreeView TreeView
        {
            get
            {
                if ((this.m_InternalCOMObject.TreeView == null))
                    return null;

                return new TreeView(this.m_InternalCOMObject.TreeView);
            }
        }

        public ImageView ImageView
        {
            get
            {
                if ((this.m_InternalCOMObject.ImageView == null))
                    return null;

                return new ImageView(this.m_InternalCOMObject.ImageView);
            }
        }

        public EditView EditView
        {
            get
            {
                if ((this.m_InternalCOMObject.EditView == null))
                    return null;

                return new EditView(this.m_InternalCOMObject.EditView);
            }
        }

        public Zendelor.AddIn.DRID.Region CurrentRegion
        {
            get
            {
                if (m_InternalCOMObject.CurrentRegion == null)
                    return null;

                Zendelor.DRID.Interop.IRegion comObject;
                if (Zendelor.AddIn.MarshalHelper.IsCOMObject(this.m_InternalCOMObject))
                    comObject = this.m_InternalCOMObject.CurrentRegion;
                else
                    comObject = Zendelor.AddIn.MarshalHelper.GetValidCOMObject<Zendelor.DRID.Interop.IRegion>(this.m_InternalCOMObject.CurrentRegion);

                return new Zendelor.AddIn.DRID.Region(comObject);
            }
        }

        public Zendelor.AddIn.DCore.Page CurrentPage
        {
            get
            {
                if (m_InternalCOMObject.CurrentPage == null)
                    return null;

                Zendelor.DCore.Interop.Page comObject;
                if (Zendelor.AddIn.MarshalHelper.IsCOMObject(this.m_InternalCOMObject))
                    comObject = this.m_InternalCOMObject.CurrentPage;
                else
                    comObject = Zendelor.AddIn.MarshalHelper.GetValidCOMObject<Zendelor.DCore.Interop.Page>(this.m_InternalCOMObject.CurrentPage);

                return new Zendelor.AddIn.DCore.Page(comObject);
            }
        }

        //***********************************************
        //Information
        //***********************************************
        public string Version
        {
            get
            {
                return this.m_InternalCOMObject.Version;
            }
        }

        public bool IsJobCanceled
        {
            get
            {
                return this.m_InternalCOMObject.IsJobCanceled;
            }
        }
        public bool IsJobCommitted
        {
            get
            {
                return this.m_InternalCOMObject.IsJobCommitted;
            }
        }

        public int LastJobResult
        {
            get
            {
                return this.m_InternalCOMObject.LastJobResult;
            }
        }

        //***********************************************
        //Values
        //***********************************************
        public string Caption
        {
            get
            {
                return this.m_InternalCOMObject.Caption;
            }
            set
            {
                this.m_InternalCOMObject.Caption = value;
            }
        }

        //***********************************************
        //Batch related
        //***********************************************
        public Zendelor.AddIn.DCore.FilterList JobFilter
        {
            set
            {
                // Write-only: the AddIn FilterList is turned into its DCore form by
                // FilterList.GetDCoreRepresentation before assignment. JobSort does the same with
                // SortList.GetDCoreRepresentation.
                this.m_InternalCOMObject.JobFilter = Zendelor.AddIn.DCore.FilterList.GetDCoreRepresentation(value);
            }
        }

        public Zendelor.AddIn.DCore.SortList JobSort
        {
            set
            {
                this.m_InternalCOMObject.JobSort = Zendelor.AddIn.DCore.SortList.GetDCoreRepresentation(value);
            }
        }

        public int JobCount
        {
            set
            {
                // Write-only; the count is forwarded unchecked, so zero or negative values reach
                // the engine as given.
                this.m_InternalCOMObject.JobCount = value;
            }
        }

        //***********************************************
        // Security
        //***********************************************
        public bool IsVerifyAdmin
        {
            get
            {
                return m_InternalCOMObject.IsVerifyAdmin;
            }
        }

        public string CurrentVerifyGroupName
        {
            get
            {
                return m_InternalCOMObject.CurrentVerifyGroupName;
            }
        }

        public VerifyUtilities VerifyUtilities
        {
            get
            {
                if (m_InternalCOMObject.VerifyUtilities == null)
                    return null;

                // Returns a new wrapper per read, or null when the engine has no utilities object.
                return new VerifyUtilities(m_InternalCOMObject.VerifyUtilities);
            }
        }

        public bool SnippetMode
        {
            get
            {
                return m_InternalCOMObject.SnippetMode;
            }

            set
            {
                m_InternalCOMObject.SnippetMode = value;
            }
        }

        public int DocumentCount
        {
            get
            {
                return m_InternalCOMObject.DocumentCount;
            }
            set
            {
                m_InternalCOMObject.DocumentCount = value;
            }
        }

        public string SuperDocFilterProperty
        {
            get
            {
                return m_InternalCOMObject.SuperDocFilterProperty;
            }
            set
            {
                m_InternalCOMObject.SuperDocFilterProperty = value;
            }
        }

        //***********************************************
        // Image types
        //***********************************************

        public const string ImageTypeScan = "ImageTypeScan";

        public const string ImageTypeProcessed = "ImageTypeProcessed";

        public const string ImageTypeColor = "ImageTypeColor";

        public const string ImageTypeExt = "ImageTypeExt";

        public const string ImageTypeFText = "ImageTypeFText";

        //***********************************************
        // Core Functions
        //***********************************************
        public void SetImageTypeVisible(string ImageType, bool Visible)
        {
            // The ImageType* constants above are the strings this class defines for this argument,
            // each equal to its own name. Any other string is forwarded unchecked as well.
            m_InternalCOMObject.SetImageTypeVisible(ImageType, Visible);
        }

        public bool IsImageTypeVisible(string ImageType)
        {
            return m_InternalCOMObject.IsImageTypeVisible(ImageType);
        }

        public void UpdateAll()
        {
            m_InternalCOMObject.UpdateAll();
        }

        public bool LoadJob(int JobId)
        {
            // LoadJob, CommitJob and CancelJob forward the job or result ID without checks and
            // return the engine's bool unchanged.
            return m_InternalCOMObject.LoadJob(JobId);
        }

        public bool CommitJob(int ResultId)
        {
            return m_InternalCOMObject.CommitJob(ResultId);
        }

        public bool CancelJob()
        {
            return m_InternalCOMObject.CancelJob();
        }

        //***********************************************
        // Menu Functions
        //***********************************************
        public void AddMenu(string MenuName, int Index, bool Override)
        {
            // Menu methods forward names, indices, IDs and the Override flag unchanged; this
            // wrapper keeps no record of menus it has added.
            m_InternalCOMObject.AddMenu(MenuName, Index, Override);
        }
        public void SetMenuEntryState(int nID, bool State)
        {
            m_InternalCOMObject.SetMenuEntryState(nID, State);
        }

        public void SendStringMessage(string Msg, int Panel, EMessageType MsgType)
        {
            // MsgType is cast by value to the interop EMessageType; Panel is passed as given.
            m_InternalCOMObject.SendStringMessage(Msg, Panel, (Zendelor.Verify.Interop.EMessageType)MsgType);
        }

        public string ShowJobList(Zendelor.AddIn.LibDGraph2.DGraph JobList)
        {
            // A null DGraph is sent as null, and the engine's string result is returned as is.
            return m_InternalCOMObject.ShowJobList(JobList == null ? null : JobList.m_InternalCOMObject);
        }

        public int AddMenuEntry(string EntryName, string FunctionName, int MenuIndex, int SubMenuIndex, EKeyShift KeyShift, EKeyCode KeyCode, bool Override)
        {
            // KeyShift and KeyCode are cast by value to the interop enums, so their numeric values
            // must match those of the interop types. The engine's int result is returned
            // unchanged.
            return m_InternalCOMObject.AddMenuEntry(EntryName, FunctionName, MenuIndex, SubMenuIndex, (Zendelor.Verify.Interop.EKeyShift)KeyShift, (Zendelor.Verify.Interop.EKeyCode)KeyCode, Override);
        }

        public void RemoveMenuEntry(int MenuIndex, int nID)
        {
            m_InternalCOMObject.RemoveMenuEntry(MenuIndex, nID);
        }

        public void RemoveMenu(int MenuIndex)
        {
            m_InternalCOMObject.RemoveMenu(MenuIndex);
        }

        public bool ClassifyDocument(string DocumentName)
        {
            return m_InternalCOMObject.ClassifyDocument(DocumentName);
        }

        public void SetMenuEntryCheckState(int nID, bool CheckState)
        {
            m_InternalCOMObject.SetMenuEntryCheckState(nID, CheckState);
        }

        public bool PrintCurrentPage()
        {
            return m_InternalCOMObject.PrintCurrentPage();
        }

        public bool PrintCurrentDocument()
        {
            return m_InternalCOMObject.PrintCurrentDocument();
        }

        //support for new features can be tested as follows
        public bool IsFeatureSupported(string FeatureName)
        {
            // If the local index does not report "IsFeatureSupported", the engine method is never
            // called and only the local index answers. Otherwise the engine is asked first.
            // Through the short-circuit ||, the local index is consulted only when the engine says
            // false, so a feature counts as supported if either source reports it.
            if (!m_FeatureIndex.IsFeatureSupported("IsFeatureSupported"))
                return m_FeatureIndex.IsFeatureSupported(FeatureName);

            return m_InternalCOMObject.IsFeatureSupported(FeatureName) || m_FeatureIndex.IsFeatureSupported(FeatureName);
        }

        public string ShowClassifyDialog(string[] List, string Default)
        {
            // The string array is converted by Converter.ConvertStringArrayToObjectArray before it
            // reaches the engine; Default is passed as given.
            return m_InternalCOMObject.ShowClassifyDialog(Converter.ConvertStringArrayToObjectArray(List), Default);
        }

        public int AddSubMenuEntry(string EntryName, string FunctionName, int MenuIndex, int ParentPos, int SubMenuIndex, EKeyShift KeyShift, EKeyCode KeyCode, bool Override)
        {
            return m_InternalCOMObject.AddSubMenuEntry(EntryName, FunctionName, MenuIndex, ParentPos, SubMenuIndex, (Zendelor.Verify.Interop.EKeyShift)KeyShift, (Zendelor.Verify.Interop.EKeyCode)KeyCode, Override);
        }

        public void Rebuild()
        {
            m_InternalCOMObject.Rebuild();
        }

        public bool PrintDocument(int eImageTag, int eShettSide)
        {
            // eImageTag and eShettSide are plain ints forwarded unchanged, with no enum
            // conversion.
            return m_InternalCOMObject.PrintDocument(eImageTag, eShettSide);
        }

        public void SendCommand(int ID, bool Asynchron)
        {
            // The command ID and the Asynchron flag are forwarded as given.
            m_InternalCOMObject.SendCommand(ID, Asynchron);
        }

        public bool IsWebVerify
        {
            get { return m_InternalCOMObject.IsWebVerify; }
        }

        public string ShowMessageBox(string text, string caption)
        {
            // This overload takes text then caption, but the engine receives caption then text. It
            // supplies a single "OK" button and an options value of 0.
            return this.m_InternalCOMObject.ShowMessageBox(caption, text, new string[] { "OK" }, 0);
        }

        public string ShowMessageBox(string text, string caption, EMessageBoxOptions options)
        {
            // Same argument swap as above; options is cast by value to the interop
            // EMessageBoxOptions.
            return this.m_InternalCOMObject.ShowMessageBox(caption, text, new string[] { "OK" }, (Zendelor.Verify.Interop.EMessageBoxOptions)options);
        }

        public string ShowMessageBox(string text, string caption, string[] buttons, EMessageBoxOptions options)
        {
            // The buttons array is passed as given, so a null or empty array reaches the engine
            // unchanged; the engine's string result is returned.
            return this.m_InternalCOMObject.ShowMessageBox(caption, text, buttons, (Zendelor.Verify.Interop.EMessageBoxOptions)options);
        }

        public string ShowInputBox(string prompt, string caption)
        {
            // Prompt and caption are swapped into the engine's caption-first order, and the
            // default response is string.Empty.
            return this.m_InternalCOMObject.ShowInputBox(caption, prompt, string.Empty);
        }

        public string ShowInputBox(string prompt, string caption, string defaultResponse)
        {
            return this.m_InternalCOMObject.ShowInputBox(caption, prompt, defaultResponse);
        }
    }
}
