/*
 * Exposes IVerifyCore to COM and remoting callers by delegating to a VerifyController. Menu and
 * configuration calls go to MenuController and ConfigurationController, and job queries go to
 * JobController. Document, page and region reads run through Platform.Invoke against the current
 * document. Dialogs and job actions are raised as named client events, and the dialog methods
 * return the answer's "Val" entry. Many members return fixed values or do nothing, and the
 * navigation, edit, tree and utilities objects are created once in the constructor.
 */
using System;
using BRAROZO.X4D.WebVerify.Core.Controller;
using System.Security.Permissions;
using Zendelor.Verify.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.WOM.Interop;
using Zendelor.LibDGraph2.Interop;
using System.Collections.Generic;
using Zendelor.DRID.Interop;
using IRegion = Zendelor.DRID.Interop.IRegion;
using Document = Zendelor.DCore.Interop.Document;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    /// <summary>
    /// As a MarshalByRefObject, this instance is reached by remoting callers through a proxy, and
    /// its lifetime follows the lease set in InitializeLifetimeService.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class VerifyCoreImpl : System.MarshalByRefObject, IVerifyCore
    {
        private VerifyController _verifyController;
        private NavigationImpl _navi;
        private EditViewImpl _editView;
        private TreeViewImpl _treeView;
        private VerifyUtilitiesImpl _utilitiesImpl;
        /// <summary>
        /// Backing value of SnippetMode; the SnippetMode setter also changes the state of menu
        /// entries.
        /// </summary>
        private bool _snippetMode;

        internal VerifyCoreImpl(VerifyController verifyController) 
        {
            this._verifyController = verifyController;
            this._navi = new NavigationImpl(verifyController);
            this._editView = new EditViewImpl(verifyController);
            this._treeView = new TreeViewImpl(verifyController);
            _utilitiesImpl = new VerifyUtilitiesImpl(verifyController);
        }

        public void AddMenu(string MenuName, int Index, bool Override)
        {
            _verifyController.MenuController.AddMenu(MenuName, Index);
        }

        /// <summary>
        /// Adds a menu entry, and optionally a keyboard shortcut, inside Platform.Invoke and
        /// returns the new id. MenuController may change SubMenuIndex through ref. When
        /// FunctionName is empty the entry is a submenu, and the id returned is that index plus 3
        /// instead of menu.Id, so index 2 gives 5. AddSubMenuEntry subtracts the same 3 from
        /// ParentPos, so this value can be passed back as a parent position.
        /// </summary>
        public int AddMenuEntry(string EntryName, string FunctionName, int MenuIndex, int SubMenuIndex, Zendelor.Verify.Interop.EKeyShift KeyShift, Zendelor.Verify.Interop.EKeyCode KeyCode, bool Override)
        {
            var id = -1;
            _verifyController.Platform.Invoke(() =>
                                                {
                                                    var menu = _verifyController.MenuController.AddMenuEntry(EntryName, FunctionName, MenuIndex,
                                                                                         ref SubMenuIndex);

                                                    //submenu
                                                    if (string.IsNullOrEmpty(FunctionName)) {
                                                        SubMenuIndex += 3;
                                                    }
                                                    // The key's numeric value is the first argument, and
                                                    // each modifier is tested as a bit of KeyShift, so a
                                                    // KeyShift holding Control and Shift sets those two
                                                    // flags and leaves Alt false.
                                                    if (KeyCode != EKeyCode.EKC_None) {
                                                        _verifyController.MenuController.AddShortcut(((int) KeyCode).ToString(),
                                                                                     KeyCode.ToString().Substring(5), //EKC_
                                                                                     FunctionName, menu.Id,
                                                                                     ((int) KeyShift & (int) EKeyShift.EKS_CONTROL) > 0,
                                                                                     ((int) KeyShift & (int) EKeyShift.EKS_SHIFT) > 0,
                                                                                     ((int) KeyShift & (int) EKeyShift.EKS_ALT) > 0);
                                                    }
                                                    
                                                    id = string.IsNullOrEmpty(FunctionName) ? SubMenuIndex : menu.Id;
                                                });
            return id;
        }

        public int AddSubMenuEntry(string EntryName, string FunctionName, int MenuIndex, int ParentPos, int SubMenuIndex, Zendelor.Verify.Interop.EKeyShift KeyShift, Zendelor.Verify.Interop.EKeyCode KeyCode, bool Override)
        {
            var id = -1;
            _verifyController.Platform.Invoke(() =>
                                                {
                                                    // Removes the offset of 3 that AddMenuEntry adds to
                                                    // submenu ids.
                                                    ParentPos -= 3;
                                                    id = _verifyController.MenuController.AddSubMenuEntry(EntryName, FunctionName, MenuIndex, ParentPos, SubMenuIndex);
                                                    if (KeyCode != EKeyCode.EKC_None)
                                                    {
                                                        _verifyController.MenuController.AddShortcut(((int)KeyCode).ToString(),
                                                                                 KeyCode.ToString().Substring(5), //EKC_
                                                                                 FunctionName, id,
                                                                                 ((int)KeyShift & (int)EKeyShift.EKS_CONTROL) > 0,
                                                                                 ((int)KeyShift & (int)EKeyShift.EKS_SHIFT) > 0,
                                                                                 ((int)KeyShift & (int)EKeyShift.EKS_ALT) > 0);
                                                    }

                                                });

            return id;
        }

        /// <summary>
        /// Only raises CancelJob for the client and reports success at once, without waiting for
        /// the client.
        /// </summary>
        public bool CancelJob()
        {
            //fire events to client
            _verifyController.EventController.FireClientEvent("CancelJob", null);
            

            return true;
        }

        /// <summary>
        /// Reading gives false and the setter discards the value.
        /// </summary>
        public bool Canceled
        {
            get { return false; }
            set { }
        }

        public string Caption
        {
            get { return string.Empty; }
            set { }
        }

        /// <summary>
        /// Raises OpenModalWaitingDialog, sets the document class for the current document's
        /// SuperDoc id, and closes the dialog in finally, so the client's waiting dialog is closed
        /// even when SetDocumentClass throws. The response is then sent as DataStructure in an
        /// Update event. True is returned whenever Invoke returns.
        /// </summary>
        public bool ClassifyDocument(string DocumentName)
        {
            _verifyController.Platform.Invoke(() =>
                                                  {
                                                      var response = new Response(-1);
                                                      
                                                      _verifyController.EventController.FireClientEvent("OpenModalWaitingDialog", new Dictionary<string, string>());
                                                      try
                                                      {
                                                          _verifyController.SetDocumentClass(DocumentName,
                                                                                             _verifyController.CurrentDocument
                                                                                                 .SuperDoc.Id, response);
                                                      } finally
                                                      {
                                                          _verifyController.EventController.FireClientEvent("CloseModalWaitingDialog", new Dictionary<string, string>());
                                                      }

                                                      var parameters = new Dictionary<string, string>();
                                                      parameters["DataStructure"] = response.ToString();
                                                      _verifyController.EventController.FireClientEvent("Update", parameters);
                                                  });
    
            return true;
        }

        /// <summary>
        /// No feature is reported as supported.
        /// </summary>
        public bool IsFeatureSupported(string FeatureName)
        {
            return false;
        }

        /// <summary>
        /// Sends the result to the client as text under JobResult and returns true without waiting
        /// for the client to act.
        /// </summary>
        public bool CommitJob(int jobresult)
        {
            var parameters = new Dictionary<string, string>();
            parameters["JobResult"] = jobresult.ToString();

            //fire events to client
            _verifyController.EventController.FireClientEvent("CommitJob", parameters);


            return true;
        }

        /// <summary>
        /// Gives null when the current document has no SuperDoc, and otherwise its ClassData cast
        /// to Document. The setter ignores its value.
        /// </summary>
        public Document CurrentDocument {
            get
            {
                Document doc = null;
                _verifyController.Platform.Invoke(() =>
                                                      {
                                                          if (_verifyController.CurrentDocument.SuperDoc != null)
                                                          {
                                                              doc = (Document)_verifyController.CurrentDocument.SuperDoc.ClassData;
                                                          }
                                                      });
                return doc;
            }
            set { }
        } 

        /// <summary>
        /// Reads the current page's SuperDoc ClassData as a Sheet and returns its front page.
        /// </summary>
        public Page CurrentPage
        {
            get
            {
                Page page = null;
                _verifyController.Platform.Invoke(() =>
                                                      {
                                                          page = ((Sheet)_verifyController.CurrentDocument.CurrentPage.SuperDoc.ClassData).FrontPage;
                                                      });
                return page;
            }
        }

        /// <summary>
        /// Returns null at once while IsCurrentRegionNotAvailable is set. Otherwise the region's
        /// Name is read first, and the region is returned only if that read succeeds. An exception
        /// is logged and leaves the result null, as does having no current field.
        /// </summary>
        public IRegion CurrentRegion
        {
            get
            {
                IRegion region = null;
                if (IsCurrentRegionNotAvailable)
                {
                    return region;
                }
                _verifyController.Platform.Invoke(() =>
                                                   {
                                                       if (_verifyController.CurrentDocument.CurrentField != null)
                                                       {
                                                           try
                                                           {
                                                               var regionName = _verifyController.CurrentDocument.CurrentField.Region.Name;
                                                               region = _verifyController.CurrentDocument.CurrentField.Region;
                                                           }
                                                           catch (Exception e)
                                                           {
                                                               Logger.Instance.LogException(e);
                                                           }
                                                       }
                                                   });
                return region;
            }
        }

        public string CurrentVerifyGroupName => "";

        /// <summary>
        /// Always reports one document; assignments are ignored.
        /// </summary>
        public int DocumentCount
        {
            get {return 1;}
            set { }
        }

        public IEditView EditView
        {
            get
            {
                return _editView;
            }
        }

        /// <summary>
        /// Created with the instance and, unlike the other view objects, not given the controller.
        /// </summary>
        private ImageViewImpl _imageView = new ImageViewImpl();
        public IImageView ImageView
        {
            get
            {
                return _imageView;
            }
        }

        public bool IsJobCanceled
        {
            get
            {
                return _verifyController.JobController.IsJobCanceled ;
            }
        }

        public bool IsJobCommitted
        {
            get
            {
                return _verifyController.JobController.IsJobCommitted;
            }
        }

        public bool IsVerifyAdmin => false;

        /// <summary>
        /// JobCount, JobFilter and JobSort are write-only and pass their values straight to
        /// JobController.
        /// </summary>
        public int JobCount
        {
            set
            {
                _verifyController.JobController.JobCount = value;
            }
        }

        public object JobFilter
        {
            set
            {
                _verifyController.JobController.JobFilter = value;
            }
        }

        public object JobSort
        {
            set
            {
                _verifyController.JobController.JobSort = value;
            }
        }

        public int LanguageID
        {
            get
            {
                return _verifyController.LanguageId;
            }
        }

        public int LastJobResult => 100;

        /// <summary>
        /// Sends the id to the client as text under JobId and returns true without waiting for the
        /// job to load.
        /// </summary>
        public bool LoadJob(int JobId)
        {
            var parameters = new System.Collections.Generic.Dictionary<string, string>();
            parameters["JobId"] = JobId.ToString();

            //fire events to client
            _verifyController.EventController.FireClientEvent("LoadJob", parameters);


            return true;
        }

        public INavigator Navigator
        {
            get
            {
                return _navi;
            }
        }

        /// <summary>
        /// The print methods below return true, and Rebuild and the menu, message, command and mask
        /// methods have empty bodies.
        /// </summary>
        public bool PrintCurrentDocument()
        {
            return true;
        }

        public bool PrintCurrentPage()
        {
            return true;
        }

        public bool PrintDocument(int eImageTag, int eShettSide)
        {
            return true;
        }

        public void Rebuild()
        {
            
        }

        public void RemoveMenu(int MenuIndex)
        {
            
        }

        public void RemoveMenuEntry(int MenuIndex, int nID)
        {
            
        }

        public void SendCommand(int ID, bool Asynchron)
        {
            
        }

        public void SendStringMessage(string Msg, int Panel, EMessageType MsgType)
        {
            
        }

        public void SetMaskImageAttribute(int CColor, int Opacity)
        {
            
        }

        public void SetMenuEntryCheckState(int nID, bool CheckState)
        {
            
        }

        public void SetMenuEntryState(int nID, bool State)
        {
            
        }

        public string ShowClassifyDialog(object List, string Default)
        {
            return string.Empty;
        }

        /// <summary>
        /// Raises an InputBox event with Title, Text and DefaultString, and returns the Val entry
        /// of what FireClientEvent returns.
        /// </summary>
        public string ShowInputBox(string title, string Text, string DefaultString)
        {

            var parameters = new Dictionary<string, string>();
            parameters["Text"] = Text;
            parameters["Title"] = title;
            parameters["DefaultString"] = DefaultString;

            //fire events to client
            var clientParams = _verifyController.EventController.FireClientEvent("InputBox", parameters);
            var result = clientParams["Val"];

            return result;
        }

        public string ShowJobList(DGraph JobList)
        {
            return string.Empty;
        }

        /// <summary>
        /// Works like ShowInputBox, but Type is sent as its integer value and the buttons are
        /// joined with "|", so {"OK", "Cancel"} becomes "OK|Cancel". The buttons argument is cast
        /// to Array.
        /// </summary>
        public string ShowMessageBox(string title, string Text, object buttons, EMessageBoxOptions Type)
        {
            var parameters = new Dictionary<string, string>();
            parameters["Text"] = Text;
            parameters["Title"] = title;
            parameters["Type"] = ((int) Type).ToString();
            var buttonsString = "";
            foreach (var button in (Array)buttons)
            {
                buttonsString += (buttonsString == "" ? "" : "|") + button.ToString();
            }
            parameters["Buttons"] = buttonsString;
            //fire events to client
            var clientParams = _verifyController.EventController.FireClientEvent("MsgBox", parameters);
            var result = clientParams["Val"];

            return result;
        }

        /// <summary>
        /// When true, CurrentRegion skips the platform lookup and returns null.
        /// </summary>
        public bool IsCurrentRegionNotAvailable {get;set;}

        /// <summary>
        /// Setting true disables the listed row, document split, merge and attachment commands, and
        /// setting false enables them again. Each command is looked up by id in MenuController.
        /// </summary>
        public bool SnippetMode
        {
            get
            {
                return _snippetMode;
            }
            set 
            {
                _snippetMode = value;
                // deactivate table operations, as they do not works with snippetmode 
                string[] ids = new string[] {"INSERT_TABLE_ROW_BEFORE_CURRENT", "INSERT_TABLE_ROW_AFTER_CURRENT",
                                             "DELETE_TABLE_ROW", "RECREATE_DOCUMENT_RESULT",
                                             "MERGE_WITH_NEXT_DOCUMENT", "MERGE_WITH_PREVIOUS_DOCUMENT", "SPLIT_DOCUMENT",
                                             "MARK_AS_ATTACHMENT", "ADD_TO_PREVIOUS_DOCUMENT_AS_ATTACHMENT"};
                foreach (var id in ids)
                {
                    var item = _verifyController.MenuController.FindMenuEntryById(id, null);
                    item.IsEnabled = !value;
                }

            }
        }
       
        public ITreeView TreeView
        {
            get
            {
                return _treeView;
            }
        }

        public void UpdateAll()
        {
            
        }

        /// <summary>
        /// Always reports normal mode and ignores assignments.
        /// </summary>
        public EVerifyMode VerifyMode{ get {return EVerifyMode.EVM_NORMAL;} set {} }

        public IVerifyUtilities VerifyUtilities => _utilitiesImpl;

        /// <summary>
        /// Static, so the version string is available without an instance; Version returns the same
        /// value.
        /// </summary>
        public static string _GetVersion()
		{
			return "3.0.26.150";
        }

        public string Version
        {
            get
            {
                return _GetVersion();
            }
        }

        public bool IsWebVerify => true;



        /// <summary>
        /// Only a lease still in its Initial state can be configured, so the values are set only
        /// then. The lease gets 300 minutes before its first expiry and waits 10 minutes for a
        /// sponsor. Each call brings the remaining time back up to at least 60 seconds.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        public override object InitializeLifetimeService()
        {
            System.Runtime.Remoting.Lifetime.ILease lease =
                (System.Runtime.Remoting.Lifetime.ILease)base.InitializeLifetimeService();

            if (lease.CurrentState == System.Runtime.Remoting.Lifetime.LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(300);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(10);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(60);

            }
            return lease;
        }

        /// <summary>
        /// Image type visibility and the SuperDoc filter property are stored in
        /// ConfigurationController, and these members only pass values through.
        /// </summary>
        public void SetImageTypeVisible(string ImageTag, bool val)
		{
            _verifyController.ConfigurationController.SetImageTypeVisible(ImageTag, val);
		}

		public bool IsImageTypeVisible(string ImageTag)
		{
            return _verifyController.ConfigurationController.IsImageTypeVisible(ImageTag);
		}

		public string SuperDocFilterProperty {
			get
			{
				return _verifyController.ConfigurationController.SuperDocFilterProperty;
			}
			set
			{
                _verifyController.ConfigurationController.SuperDocFilterProperty = value;
			}
		}

	}
}
