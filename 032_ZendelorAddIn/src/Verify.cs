/*
 * Wraps the Verify COM interfaces in plain .NET classes for add-ins. Every class built on an
 * interop interface keeps that object in an internal field, passes it to WrapperList.AddToList in
 * its constructor, and forwards its properties and methods to it. Getters that return another
 * interface test it for null and build a fresh wrapper on each read. Setters and parameters unwrap
 * wrappers back to their interop objects and pass null through. VerifyCore hands out wrappers for
 * the navigator, the views, the current document, page and region, and the utilities, and EditView
 * turns its elements into Control wrappers when indexed or enumerated.
 */
using System;
using System.Collections;
using Zendelor.AddIn.AddInManager;

namespace Zendelor.AddIn
{
    namespace Verify
    {
        /// <summary>
        /// Wraps the Verify core object. Besides plain forwarding, it keeps a FeatureIndex built
        /// from the core's version string, which IsFeatureSupported consults.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class VerifyCore
        {
            #region Member Variablen

            /// <summary>
            /// Interop core object that every member of this class forwards to. It is set in the
            /// constructor and is internal, so code in the same assembly can reach it.
            /// </summary>
            internal Zendelor.Verify.Interop.IVerifyCore m_InternalCOMObject;

            /// <summary>
            /// Built in the constructor from the core's parsed version, with one registered name.
            /// IsFeatureSupported queries it for names the core may not answer itself.
            /// </summary>
            private Zendelor.AddIn.AddInManager.FeatureIndex m_FeatureIndex;
            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public VerifyCore(Zendelor.Verify.Interop.IVerifyCore value)
            {
                WrapperList.AddToList(value, "VerifyCore");

                m_InternalCOMObject = value;

                var coreVersion = new System.Version(m_InternalCOMObject.Version);
                m_FeatureIndex = new FeatureIndex("VerifyCore", coreVersion);
                // Registers the name "IsFeatureSupported" with a version string.
                // IsFeatureSupported below asks the index about exactly this name to decide
                // whether it may call the core's own check.
                m_FeatureIndex.Register("IsFeatureSupported", "3.0.27.157");
            }

            #endregion

            #region Member Zugriff

            public int LanguageID
            {
                // Read-only, with no local copy; each access asks the core again.
                get { return m_InternalCOMObject.LanguageID; }
            }

            public bool Canceled
            {
                get { return m_InternalCOMObject.Canceled; }
                set { m_InternalCOMObject.Canceled = value; }
            }

            /// <summary>
            /// The getter reads the COM property twice: once for the null test and once to cast it
            /// to the DCore Document interface. A non-null value of another type throws
            /// InvalidCastException. Each read returns a new wrapper, so two reads are not
            /// reference-equal even when the core returns the same document. The setter unwraps the
            /// given wrapper's interop object and passes null through unchanged.
            /// </summary>
            public Zendelor.AddIn.DCore.Document CurrentDocument
            {
                get
                {
                    if (m_InternalCOMObject.CurrentDocument == null)
                    {
                        return null;
                    }
                    return new Zendelor.AddIn.DCore.Document((Zendelor.DCore.Interop.Document)m_InternalCOMObject.CurrentDocument);
                }
                set
                {
                    if (value == null)
                    {
                        m_InternalCOMObject.CurrentDocument = null;
                    }
                    else
                    {
                        this.m_InternalCOMObject.CurrentDocument = value.m_InternalCOMObject;
                    }
                }
            }

            /// <summary>
            /// The enum value passes between the wrapper and the core without any conversion.
            /// </summary>
            public EVerifyMode VerifyMode
            {
                get { return m_InternalCOMObject.VerifyMode; }
                set { m_InternalCOMObject.VerifyMode = value; }
            }

            /// <summary>
            /// Same null-test-then-wrap pattern as CurrentDocument. Each read builds a new
            /// Navigator, so callers that move repeatedly can keep one wrapper instead of reading
            /// this property every time.
            /// </summary>
            public Navigator Navigator
            {
                get
                {
                    if (m_InternalCOMObject.Navigator == null)
                    {
                        return null;
                    }
                    return new Navigator((Zendelor.Verify.Interop.INavigator)m_InternalCOMObject.Navigator);
                }
            }

            /// <summary>
            /// Null when the core has no tree view; otherwise a fresh TreeView wrapper on each
            /// read.
            /// </summary>
            public TreeView TreeView
            {
                get
                {
                    if (m_InternalCOMObject.TreeView == null)
                    {
                        return null;
                    }
                    return new TreeView((Zendelor.Verify.Interop.ITreeView)m_InternalCOMObject.TreeView);
                }
            }

            /// <summary>
            /// Null when the core has no image view; otherwise a fresh ImageView wrapper on each
            /// read.
            /// </summary>
            public ImageView ImageView
            {
                get
                {
                    if (m_InternalCOMObject.ImageView == null)
                    {
                        return null;
                    }
                    return new ImageView((Zendelor.Verify.Interop.IImageView)m_InternalCOMObject.ImageView);
                }
            }

            /// <summary>
            /// Null when the core has no edit view; otherwise a fresh EditView, which also builds
            /// its own ItemExists indexer.
            /// </summary>
            public EditView EditView
            {
                get
                {
                    if (m_InternalCOMObject.EditView == null)
                    {
                        return null;
                    }
                    return new EditView((Zendelor.Verify.Interop.IEditView)m_InternalCOMObject.EditView);
                }
            }

            /// <summary>
            /// Casts the core's value to the DRID Region interface before wrapping. A value of
            /// another type throws InvalidCastException.
            /// </summary>
            public Zendelor.AddIn.DRID.Region CurrentRegion
            {
                get
                {
                    if (m_InternalCOMObject.CurrentRegion == null)
                    {
                        return null;
                    }
                    return new Zendelor.AddIn.DRID.Region((Zendelor.DRID.Interop.Region)m_InternalCOMObject.CurrentRegion);
                }
            }

            /// <summary>
            /// Casts the core's value to the DCore Page interface before wrapping, following the
            /// same two-read pattern as the other getters.
            /// </summary>
            public Zendelor.AddIn.DCore.Page CurrentPage
            {
                get
                {
                    if (m_InternalCOMObject.CurrentPage == null)
                    {
                        return null;
                    }
                    return new Zendelor.AddIn.DCore.Page((Zendelor.DCore.Interop.Page)m_InternalCOMObject.CurrentPage);
                }
            }

            /// <summary>
            /// The same core property the constructor parses for the feature index. Here it is
            /// returned as the raw string on each access.
            /// </summary>
            public string Version
            {
                get { return m_InternalCOMObject.Version; }
            }

            public bool IsJobCanceled
            {
                get
                {
                    return m_InternalCOMObject.IsJobCanceled;
                }
            }

            public bool IsJobCommitted
            {
                get
                {
                    return m_InternalCOMObject.IsJobCommitted;
                }
            }

            /// <summary>
            /// A raw integer from the core; no enum or mapping is applied here.
            /// </summary>
            public int LastJobResult
            {
                get
                {
                    return m_InternalCOMObject.LastJobResult;
                }
            }

            public string Caption
            {
                get { return m_InternalCOMObject.Caption; }
                set { m_InternalCOMObject.Caption = value; }
            }

            /// <summary>
            /// Write-only. The FilterList is converted to its DCore form by
            /// FilterList.GetDCoreRepresentation before it reaches the core.
            /// </summary>
            public Zendelor.AddIn.DCore.FilterList JobFilter
            {
				set { m_InternalCOMObject.JobFilter = Zendelor.AddIn.DCore.FilterList.GetDCoreRepresentation(value);}
            }

            /// <summary>
            /// Write-only. The SortList is converted by SortList.GetDCoreRepresentation in the same
            /// way as JobFilter.
            /// </summary>
            public Zendelor.AddIn.DCore.SortList JobSort
            {
                set
                {
                    m_InternalCOMObject.JobSort = Zendelor.AddIn.DCore.SortList.GetDCoreRepresentation(value);
                }
            }

            /// <summary>
            /// Write-only. The value goes to the core unchanged, without any range check here.
            /// </summary>
            public int JobCount
            {
                set
                {
                    m_InternalCOMObject.JobCount = value;
                }
            }

            public bool IsVerifyAdmin
            {
                get { return m_InternalCOMObject.IsVerifyAdmin; }
            }

            public string CurrentVerifyGroupName
            {
                get { return m_InternalCOMObject.CurrentVerifyGroupName; }
            }

            /// <summary>
            /// Null when the core has no utilities object; otherwise a fresh VerifyUtilities
            /// wrapper, cast to IVerifyUtilities.
            /// </summary>
            public VerifyUtilities VerifyUtilities
            {
                get
                {
                    if (m_InternalCOMObject.VerifyUtilities == null)
                    {
                        return null;
                    }
                    return new VerifyUtilities((Zendelor.Verify.Interop.IVerifyUtilities)m_InternalCOMObject.VerifyUtilities);
                }
            }

            public bool SnippetMode
            {
                get { return m_InternalCOMObject.SnippetMode; }
                set { m_InternalCOMObject.SnippetMode = value; }
            }

            /// <summary>
            /// Read and written straight through to the core, with no local bounds check.
            /// </summary>
            public int DocumentCount
            {
                get { return m_InternalCOMObject.DocumentCount; }
                set { m_InternalCOMObject.DocumentCount = value; }
            }

            public string SuperDocFilterProperty
            {
                get { return m_InternalCOMObject.SuperDocFilterProperty; }
                set { m_InternalCOMObject.SuperDocFilterProperty = value; }
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            /// <summary>
            /// Pairs with IsImageTypeVisible. Both pass the type name string to the core unchanged.
            /// </summary>
            public void SetImageTypeVisible(string ImageType, bool Visible)
            {
                m_InternalCOMObject.SetImageTypeVisible(ImageType, Visible);
            }

            public bool IsImageTypeVisible(string ImageType)
            {
                return m_InternalCOMObject.IsImageTypeVisible(ImageType);
            }

            /// <summary>
            /// The string array is converted to an object array by
            /// Converter.ConvertStringArrayToObjectArray before the call. The core's string result
            /// is returned as is.
            /// </summary>
            public string ShowClassifyDialog(string[] List, string Default)
            {
                return m_InternalCOMObject.ShowClassifyDialog(Converter.ConvertStringArrayToObjectArray(List), Default);
            }

            /// <summary>
            /// Differs from AddMenuEntry only by the extra ParentPos argument. The returned int
            /// comes straight from the core.
            /// </summary>
            public int AddSubMenuEntry(string EntryName, string FunctionName, int MenuIndex, int ParentPos, int SubMenuIndex, Zendelor.AddIn.Verify.EKeyShift KeyShift, Zendelor.AddIn.Verify.EKeyCode KeyCode, bool Override)
            {
                return this.m_InternalCOMObject.AddSubMenuEntry(EntryName, FunctionName, MenuIndex, ParentPos, SubMenuIndex, KeyShift, KeyCode, Override);
            }

            public void Rebuild()
            {
                this.m_InternalCOMObject.Rebuild();
            }

            /// <summary>
            /// Both int arguments are forwarded without any range check. The core's bool result is
            /// returned unchanged.
            /// </summary>
            public bool PrintDocument(int eImageTag, int eShettSide)
            {
                return this.m_InternalCOMObject.PrintDocument(eImageTag, eShettSide);
            }

            public void SendCommand(int ID, bool Asynchron)
            {
                this.m_InternalCOMObject.SendCommand(ID, Asynchron);
            }

            public void UpdateAll()
            {
                this.m_InternalCOMObject.UpdateAll();
            }

            /// <summary>
            /// LoadJob, CommitJob and CancelJob each return the core's bool unchanged, with no
            /// state kept in the wrapper.
            /// </summary>
            public bool LoadJob(int JobId)
            {
                return this.m_InternalCOMObject.LoadJob(JobId);
            }

            public bool CommitJob(int ResultId)
            {
                return this.m_InternalCOMObject.CommitJob(ResultId);
            }

            public bool CancelJob()
            {
                return this.m_InternalCOMObject.CancelJob();
            }

            public void AddMenu(string MenuName, int Index, bool Override)
            {
                this.m_InternalCOMObject.AddMenu(MenuName, Index, Override);
            }

            public void SetMenuEntryState(int nID, bool State)
            {
                this.m_InternalCOMObject.SetMenuEntryState(nID, State);
            }

            public void SendStringMessage(string Msg, int Panel, Zendelor.AddIn.Verify.EMessageType MsgType)
            {
                this.m_InternalCOMObject.SendStringMessage(Msg, Panel, MsgType);
            }

            /// <summary>
            /// A null DGraph is passed to the core as null; otherwise its interop object is
            /// unwrapped first.
            /// </summary>
            public string ShowJobList(Zendelor.AddIn.LibDGraph2.DGraph JobList)
            {
                return this.m_InternalCOMObject.ShowJobList(JobList == null ? null : JobList.m_InternalCOMObject);
            }

            /// <summary>
            /// Same as AddSubMenuEntry but without a parent position. The key enums are passed
            /// through unconverted.
            /// </summary>
            public int AddMenuEntry(string EntryName, string FunctionName, int MenuIndex, int SubMenuIndex, Zendelor.AddIn.Verify.EKeyShift KeyShift, Zendelor.AddIn.Verify.EKeyCode KeyCode, bool Override)
            {
                return this.m_InternalCOMObject.AddMenuEntry(EntryName, FunctionName, MenuIndex, SubMenuIndex, KeyShift, KeyCode, Override);
            }

            public void RemoveMenuEntry(int MenuIndex, int nID)
            {
                this.m_InternalCOMObject.RemoveMenuEntry(MenuIndex, nID);
            }

            public void RemoveMenu(int MenuIndex)
            {
                this.m_InternalCOMObject.RemoveMenu(MenuIndex);
            }

            public bool ClassifyDocument(string DocumentName)
            {
                return this.m_InternalCOMObject.ClassifyDocument(DocumentName);
            }

            public void SetMenuEntryCheckState(int nID, bool CheckState)
            {
                this.m_InternalCOMObject.SetMenuEntryCheckState(nID, CheckState);
            }

            public bool PrintCurrentPage()
            {
                return this.m_InternalCOMObject.PrintCurrentPage();
            }

            public bool PrintCurrentDocument()
            {
                return this.m_InternalCOMObject.PrintCurrentDocument();
            }

            /// <summary>
            /// There are two paths. When the index does not report "IsFeatureSupported" as
            /// supported, the core is never asked and only the index answers. Otherwise the result
            /// is true if either the core or the index says so, and the || short-circuits, so a
            /// true from the core skips the index. Example: core false and index true gives true;
            /// core false and index false gives false.
            /// </summary>
            public bool IsFeatureSupported(string FeatureName)
            {
                //IsFeatureSupported in dieser Version noch nicht implementiert?
                if (!m_FeatureIndex.IsFeatureSupported("IsFeatureSupported"))
                {
                    return m_FeatureIndex.IsFeatureSupported(FeatureName);
                }

                return m_InternalCOMObject.IsFeatureSupported(FeatureName) || m_FeatureIndex.IsFeatureSupported(FeatureName);
            }

            #endregion

            #region Konstanten

            /// <summary>
            /// Public string constants whose values equal their own member names.
            /// </summary>
            public const string ImageTypeScan = "ImageTypeScan";

            public const string ImageTypeProcessed = "ImageTypeProcessed";

            public const string ImageTypeColor = "ImageTypeColor";

            public const string ImageTypeExt = "ImageTypeExt";

            public const string ImageTypeFText = "ImageTypeFText";

            #endregion
        }

        /// <summary>
        /// Wraps one control of the edit view. Instances come from the EditView indexers,
        /// ActiveControl, CreateControl and enumeration, and from another Control's ActiveCell.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class Control
        {
            #region Member Variablen

            /// <summary>
            /// Interop control that every member forwards to. It is internal, so code in the same
            /// assembly can reach it.
            /// </summary>
            internal Zendelor.Verify.Interop.IControl m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public Control(Zendelor.Verify.Interop.IControl value)
            {
                WrapperList.AddToList(value, "Control");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Member Zugriff

            public string Text
            {
                get { return m_InternalCOMObject.Text; }
                set { m_InternalCOMObject.Text = value; }
            }

            public string Caption
            {
                get { return m_InternalCOMObject.Caption; }
                set { m_InternalCOMObject.Caption = value; }
            }

            /// <summary>
            /// Write-only, like ListHeight. The value goes to the core unchanged and cannot be read
            /// back through this wrapper.
            /// </summary>
            public int TextLimit
            {
                set { this.m_InternalCOMObject.TextLimit = value; }
            }

            /// <summary>
            /// Casts the core's region to the DRID Region interface. It returns null when the core
            /// reports none, and a new wrapper on each read otherwise.
            /// </summary>
            public Zendelor.AddIn.DRID.Region Region
            {
                get
                {
                    if (m_InternalCOMObject.Region == null)
                    {
                        return null;
                    }
                    return new Zendelor.AddIn.DRID.Region((Zendelor.DRID.Interop.Region)m_InternalCOMObject.Region);
                }
            }

            public string Name
            {
                get { return m_InternalCOMObject.Name; }
            }

            public bool ReadOnly
            {
                get { return m_InternalCOMObject.ReadOnly; }
                set { m_InternalCOMObject.ReadOnly = value; }
            }

            public bool FieldInConstraint
            {
                get { return m_InternalCOMObject.FieldInConstraint; }
            }

            public bool FieldInDB
            {
                get { return m_InternalCOMObject.FieldInDB; }
            }

            public bool ScriptCompletionsEnabled
            {
                get { return m_InternalCOMObject.ScriptCompletionsEnabled; }
                set { this.m_InternalCOMObject.ScriptCompletionsEnabled = value; }
            }

            /// <summary>
            /// Returns another Control built over the core's active cell, using the same two-read
            /// pattern. It is null when the core has none.
            /// </summary>
            public Control ActiveCell
            {
                get
                {
                    if (this.m_InternalCOMObject.ActiveCell == null)
                    {
                        return null;
                    }
                    return new Control((Zendelor.Verify.Interop.IControl)this.m_InternalCOMObject.ActiveCell);
                }
            }

            public bool CustomDBEnabled
            {
                get { return this.m_InternalCOMObject.CustomDBEnabled; }
                set { this.m_InternalCOMObject.CustomDBEnabled = value; }
            }

            /// <summary>
            /// SelStartPos and SelEndPos are read-only here. The selection is changed through
            /// SetSelection, which takes start and end in the same order.
            /// </summary>
            public int SelStartPos
            {
                get { return this.m_InternalCOMObject.SelStartPos; }
            }

            public int SelEndPos
            {
                get { return this.m_InternalCOMObject.SelEndPos; }
            }

            public bool ShowFieldAlternatives
            {
                get { return this.m_InternalCOMObject.ShowFieldAlternatives; }
                set { this.m_InternalCOMObject.ShowFieldAlternatives = value; }
            }

            public int ListHeight
            {
                set { this.m_InternalCOMObject.ListHeight = value; }
            }

            public int Height
            {
                get { return this.m_InternalCOMObject.Height; }
                set { this.m_InternalCOMObject.Height = value; }
            }

            public int FontHeight
            {
                get { return this.m_InternalCOMObject.FontHeight; }
                set { this.m_InternalCOMObject.FontHeight = value; }
            }

            public bool MultiLine
            {
                get { return this.m_InternalCOMObject.MultiLine; }
                set { this.m_InternalCOMObject.MultiLine = value; }
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            /// <summary>
            /// InsertLine and DeleteLine forward their index without checking it against any count.
            /// </summary>
            public void InsertLine(int IndexBefore)
            {
                this.m_InternalCOMObject.InsertLine(IndexBefore);
            }

            public void DeleteLine(int Index)
            {
                this.m_InternalCOMObject.DeleteLine(Index);
            }

            public void ShowList()
            {
                this.m_InternalCOMObject.ShowList();
            }

            public void SetSelection(int StartPos, int EndPos)
            {
                // Both positions are forwarded unchanged; no ordering between StartPos and EndPos
                // is enforced here.
                this.m_InternalCOMObject.SetSelection(StartPos, EndPos);
            }

            public void ClearInternalLineInfo()
            {
                this.m_InternalCOMObject.ClearInternalLineInfo();
            }

            #endregion
        }

        /// <summary>
        /// Exposes the edit view as a collection of controls. Count, both indexers, ItemExists and
        /// enumeration all read the same interop object, and each element returned is a new Control
        /// wrapper.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class EditView : System.Collections.IEnumerable
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.IEditView m_InternalCOMObject;

            /// <summary>
            /// Created once in the constructor and handed out by ItemExists, so all callers share
            /// one indexer bound to this view.
            /// </summary>
            internal ItemExistsIndexer m_ItemExistsIndexer;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public EditView(Zendelor.Verify.Interop.IEditView value)
            {
                WrapperList.AddToList(value, "EditView");

                m_InternalCOMObject = value;

                // Built after m_InternalCOMObject is set. The indexer reads the owner's field at
                // each lookup, so it sees whatever interop object the view holds at that time.
                this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
            }

            #endregion

            #region Member Zugriff

            public int Count
            {
                get { return this.m_InternalCOMObject.Count; }
            }

            public ItemExistsIndexer ItemExists
            {
                get { return this.m_ItemExistsIndexer; }
            }

            #endregion

            #region Member Zugriff: Indexer

            /// <summary>
            /// get_Item is called twice: once for the null test and once for the wrap. When the
            /// core returns null for the index, this returns null instead of throwing.
            /// </summary>
            public Control this[int Index]
            {
                get
                {
                    if (this.m_InternalCOMObject.get_Item(Index) == null)
                    {
                        return null;
                    }
                    return new Control((Zendelor.Verify.Interop.IControl)this.m_InternalCOMObject.get_Item(Index));
                }
            }

            /// <summary>
            /// Same as the int indexer but looked up by name. ItemExists[name] tests a name without
            /// building a Control.
            /// </summary>
            public Control this[string Index]
            {
                get
                {
                    if (this.m_InternalCOMObject.get_Item(Index) == null)
                    {
                        return null;
                    }
                    return new Control((Zendelor.Verify.Interop.IControl)this.m_InternalCOMObject.get_Item(Index));
                }
            }

            /// <summary>
            /// Unlike the indexers, this passes the core property to the Control constructor
            /// without a cast.
            /// </summary>
            public Control ActiveControl
            {
                get
                {
                    if (this.m_InternalCOMObject.ActiveControl == null)
                    {
                        return null;
                    }
                    return new Control(this.m_InternalCOMObject.ActiveControl);
                }
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            public void Update()
            {
                this.m_InternalCOMObject.Update();
            }

            /// <summary>
            /// A null Region or Document is passed to the core as null. The core's result is read
            /// once into a local, and a null result yields null instead of a wrapper. cx, cy and
            /// Placement are forwarded unchanged.
            /// </summary>
            public Control CreateControl(Zendelor.AddIn.DRID.Region Region, Zendelor.AddIn.DCore.SuperDoc Document, string DisplayName, int cx, int cy, bool Placement)
            {
                var interopControl = this.m_InternalCOMObject.CreateControl(Region == null ? null : Region.m_InternalCOMObject, Document == null ? null : Document.m_InternalCOMObject, DisplayName, cx, cy, Placement);
                return interopControl == null ? null : new Control(interopControl);
            }

            public void RemoveControl(string Name)
            {
                this.m_InternalCOMObject.RemoveControl(Name);
            }

            public void Clear()
            {
                this.m_InternalCOMObject.Clear();
            }

            public void SetFocus(Zendelor.AddIn.DRID.Region Region)
            {
                this.m_InternalCOMObject.SetFocus(Region == null ? null : Region.m_InternalCOMObject);
            }

            /// <summary>
            /// Each call wraps the enumerator returned by the core in an EditViewEnumerator, which
            /// turns every element into a Control during foreach.
            /// </summary>
            public System.Collections.IEnumerator GetEnumerator()
            {
                return new EditViewEnumerator(this.m_InternalCOMObject.GetEnumerator());
            }

            #endregion

            #region ItemExistsIndexer

            /// <summary>
            /// Exposes get_ItemExists of the owner's interop object as a string indexer, so callers
            /// write view.ItemExists[name] and get a bool.
            /// </summary>
            public class ItemExistsIndexer
            {
                #region Member Variablen

                private EditView m_Owner;

                #endregion

                #region Konstruktoren

                public ItemExistsIndexer(EditView Owner)
                {
                    this.m_Owner = Owner;
                }

                #endregion

                #region member Zugriffe

                public bool this[string Name]
                {
                    get { return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name); }
                }

                #endregion
            }

            #endregion
        }

        /// <summary>
        /// Wraps the image view: image size, scale mode, visible rectangle and annotation display,
        /// all read from or sent to the core.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class ImageView
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.IImageView m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public ImageView(Zendelor.Verify.Interop.IImageView value)
            {
                WrapperList.AddToList(value, "ImageView");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Member Zugriff

            /// <summary>
            /// Returns a Rect wrapper over the core's rectangle object, built anew on each read
            /// after the same two-read null test.
            /// </summary>
            public Rect VisibleRect
            {
                get
                {
                    if (this.m_InternalCOMObject.VisibleRect == null)
                    {
                        return null;
                    }
                    return new Rect(this.m_InternalCOMObject.VisibleRect);
                }
            }

            public Zendelor.AddIn.Verify.EScaleMode ScaleMode
            {
                get { return this.m_InternalCOMObject.ScaleMode; }
                set { this.m_InternalCOMObject.ScaleMode = value; }
            }

            public int ImageHeight
            {
                get { return this.m_InternalCOMObject.ImageHeight; }
            }

            public int ImageWidth
            {
                get { return this.m_InternalCOMObject.ImageWidth; }
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            public void ShowAnnotations()
            {
                this.m_InternalCOMObject.ShowAnnotations();
            }

            public void ClearAnnotations()
            {
                this.m_InternalCOMObject.ClearAnnotations();
            }

            /// <summary>
            /// Takes the two corners as four ints in x1, y1, x2, y2 order, matching the Rect
            /// property names. They are forwarded without checks.
            /// </summary>
            public void SetVisibleRect(int x1, int y1, int x2, int y2)
            {
                this.m_InternalCOMObject.SetVisibleRect(x1, y1, x2, y2);
            }

            public void Update()
            {
                this.m_InternalCOMObject.Update();
            }

            #endregion
        }

        /// <summary>
        /// Moves through fields, groups and documents. Each method returns the core's bool
        /// unchanged.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class Navigator
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.INavigator m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public Navigator(Zendelor.Verify.Interop.INavigator value)
            {
                WrapperList.AddToList(value, "Navigator");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            public bool GoToNextErrorField()
            {
                return this.m_InternalCOMObject.GoToNextErrorField();
            }

            public bool NextField()
            {
                return this.m_InternalCOMObject.NextField();
            }

            public bool NextGroup()
            {
                return this.m_InternalCOMObject.NextGroup();
            }

            public bool NextDocument()
            {
                return this.m_InternalCOMObject.NextDocument();
            }

            public bool PreviousField()
            {
                return this.m_InternalCOMObject.PreviousField();
            }

            public bool PreviousGroup()
            {
                return this.m_InternalCOMObject.PreviousGroup();
            }

            public bool PreviousDocument()
            {
                return this.m_InternalCOMObject.PreviousDocument();
            }

            /// <summary>
            /// A null Region is passed as null; otherwise the DRID interop region is unwrapped.
            /// </summary>
            public bool SetActiveField(Zendelor.AddIn.DRID.Region Region)
            {
                return this.m_InternalCOMObject.SetActiveField(Region == null ? null : Region.m_InternalCOMObject);
            }

            /// <summary>
            /// A null Document is passed as null; otherwise the DCore interop document is
            /// unwrapped.
            /// </summary>
            public bool SetActiveDocument(Zendelor.AddIn.DCore.Document Document)
            {
                return this.m_InternalCOMObject.SetActiveDocument(Document == null ? null : Document.m_InternalCOMObject);
            }

            #endregion
        }

        /// <summary>
        /// Read-write view over a core rectangle. Each coordinate property reads or writes the
        /// interop object directly, so nothing is cached in the wrapper.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false), CLSCompliant(true)]
        public class Rect
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.IRect m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public Rect(Zendelor.Verify.Interop.IRect value)
            {
                WrapperList.AddToList(value, "Rect");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Member Zugriff

            public int x1
            {
                get { return this.m_InternalCOMObject.x1; }
                set { this.m_InternalCOMObject.x1 = value; }
            }

            public int x2
            {
                get { return this.m_InternalCOMObject.x2; }
                set { this.m_InternalCOMObject.x2 = value; }
            }

            public int y1
            {
                get { return this.m_InternalCOMObject.y1; }
                set { this.m_InternalCOMObject.y1 = value; }
            }

            public int y2
            {
                get { return this.m_InternalCOMObject.y2; }
                set { this.m_InternalCOMObject.y2 = value; }
            }

            #endregion
        }

        /// <summary>
        /// Wraps the tree view. SelectedSuperDoc follows the same get and set pattern as
        /// VerifyCore.CurrentDocument, using the DCore SuperDoc interface.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class TreeView
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.ITreeView m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public TreeView(Zendelor.Verify.Interop.ITreeView value)
            {
                WrapperList.AddToList(value, "TreeView");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Member Zugriff

            /// <summary>
            /// The getter casts to DCore SuperDoc and wraps it anew on each read. The setter
            /// unwraps the given wrapper or passes null.
            /// </summary>
            public Zendelor.AddIn.DCore.SuperDoc SelectedSuperDoc
            {
                get
                {
                    if (m_InternalCOMObject.SelectedSuperDoc == null)
                    {
                        return null;
                    }
                    return new Zendelor.AddIn.DCore.SuperDoc((Zendelor.DCore.Interop.SuperDoc)m_InternalCOMObject.SelectedSuperDoc);
                }
                set
                {
                    if (value == null)
                    {
                        m_InternalCOMObject.SelectedSuperDoc = null;
                    }
                    else
                    {
                        this.m_InternalCOMObject.SelectedSuperDoc = value.m_InternalCOMObject;
                    }
                }
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            public void Update()
            {
                this.m_InternalCOMObject.Update();
            }

            /// <summary>
            /// A null SuperDoc is passed as null; otherwise its interop object is unwrapped.
            /// </summary>
            public void UpdateDocumentState(Zendelor.AddIn.DCore.SuperDoc Document)
            {
                this.m_InternalCOMObject.UpdateDocumentState(Document == null ? null : Document.m_InternalCOMObject);
            }

            #endregion
        }

        /// <summary>
        /// Wraps the utilities object: text formatting by names or by region, and a message box.
        /// All are forwarded unchanged.
        /// </summary>
        [CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
        public class VerifyUtilities
        {
            #region Member Variablen

            internal Zendelor.Verify.Interop.IVerifyUtilities m_InternalCOMObject;

            #endregion

            #region Konstruktoren

            [CLSCompliant(false)]
            public VerifyUtilities(Zendelor.Verify.Interop.IVerifyUtilities value)
            {
                WrapperList.AddToList(value, "VerifyUtilities");

                m_InternalCOMObject = value;
            }

            #endregion

            #region Zugriff auf Memberfunktionen

            public string FormatText(string DocumentName, string FieldName, string Text)
            {
                return m_InternalCOMObject.FormatText(DocumentName, FieldName, Text);
            }

            public string FormatTextForRegion(Zendelor.AddIn.DRID.Region Region, string Text)
            {
                // A null Region is passed as null; the formatted string comes back from the core
                // unchanged.
                return m_InternalCOMObject.FormatTextForRegion(Region == null ? null : Region.m_InternalCOMObject, Text);
            }

            /// <summary>
            /// Type and the returned int are raw core values; no enum maps them here.
            /// </summary>
            public int MessageBox(string Text, int Type)
            {
                return m_InternalCOMObject.MessageBox(Text, Type);
            }

            #endregion
        }

        /// <summary>
        /// Adapts the core's enumerator for EditView. Movement and reset go straight to it, and
        /// Current turns each element into a Control.
        /// </summary>
        public class EditViewEnumerator : System.Collections.IEnumerator
        {
            #region Member Variablen

            private System.Collections.IEnumerator m_Enumerator;

            #endregion

            #region Konstruktoren

            public EditViewEnumerator(System.Collections.IEnumerator Enumerator)
            {
                this.m_Enumerator = Enumerator;
            }

            #endregion

            #region IEnumerator Members

            /// <summary>
            /// Builds a new Control on every read, so reading Current twice in one step yields two
            /// wrappers. The element is cast to IControl, and an element of another type throws
            /// InvalidCastException. No null test is made here.
            /// </summary>
            public object Current
            {
                get { return new Control((Zendelor.Verify.Interop.IControl)this.m_Enumerator.Current); }
            }

            /// <summary>
            /// Forwards to the inner enumerator and returns its result, so the sequence ends
            /// exactly when the core's sequence ends.
            /// </summary>
            public bool MoveNext()
            {
                return this.m_Enumerator.MoveNext();
            }

            public void Reset()
            {
                this.m_Enumerator.Reset();
            }

            #endregion
        }
    }
}
