/*
 * Keeps the main-menu tree as a list of top-level Menu objects, each holding a list of child
 * entries, along with a list of keyboard shortcuts. The constructor builds the default tree, and
 * scripting can later insert top-level menus, entries and sub-entries by position, which sets
 * IsModified. GetMenu and GetShortcuts serialize the current state into XML elements of a
 * Response. LoadMenuStatesConfiguration enables or disables entries from configuration by command
 * name, and CallMenuEntry routes a chosen entry to the script engine of the shared
 * VerifyController. Positions passed by callers are list indices, so inserts shift later entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

using BRAROZO.X4D.WebVerify.Core.Common;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    public class MenuController
    {
        /// <summary>
        /// Shared controller that supplies the script engine for CallMenuEntry and the
        /// configuration used for enabled states.
        /// </summary>
        private VerifyController _verifyController;
        /// <summary>
        /// Top-level menus in display order; MenuIndex arguments index into this list.
        /// </summary>
        private List<Menu> _menu;
        /// <summary>
        /// Kept in insertion order with no duplicate check, so adding the same key twice serializes
        /// both.
        /// </summary>
        private List<Shortcut> _shortcuts = new List<Shortcut>();

        public Menu FileMenu { get; private set; }
        public Menu EditMenu { get; private set; }
        public Menu DocumentMenu { get; private set; }
        public Menu SplittingMenu { get; private set; }
        public Menu NavigationMenu { get; private set; }
        public Menu ImageMenu { get; private set; }
        public Menu ViewMenu { get; private set; }
        public Menu ExtrasMenu { get; private set; }
        public Menu HelpMenu { get; private set; }

        public MenuController(VerifyController verifyController)
        {
            _verifyController = verifyController;
            CreateDefaultMenu();
        }

        public void AddShortcut(string key, string displayName, string functionId, int id, bool isShift, bool isAlt, bool isCtrl)
        {
            _shortcuts.Add(new Shortcut(key, displayName, functionId, id, isShift, isAlt, isCtrl));
        }
        
        public void GetShortcuts(Response currentResponse)
        {
            // Produces one Shortcuts root with one Shortcut child per stored entry; with no
            // shortcuts the root is still created, empty.
            XmlElement parent = currentResponse.CreateXMLElement("Shortcuts", null);
                        
            foreach (Shortcut shortcut in _shortcuts)
            {
                XmlElement node = currentResponse.CreateXMLElement("Shortcut", parent);
                shortcut.ToXMLString(node);
            }
        }

        /// <summary>
        /// Replaces _menu with a fresh tree, so entries added by script are dropped if this is
        /// called again; shortcuts are left as they are.
        /// </summary>
        public void CreateDefaultMenu()
        {
            _menu = new List<Menu>();
            //
            // File-Menu
            //
            FileMenu = new Menu(Strings.MenuHeaderFile, false);
            // Entries built with a flag and a key such as JOBHEADER use a different constructor
            // from command entries. Command entries carry the function id that FindMenuEntryById
            // and LoadMenuStatesConfiguration match on.
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileJob,true,"JOBHEADER"));
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileCommitJob,"SAVE_JOB",false,true));
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileCanceljob,"CANCEL_JOB",false,true));
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileSendJobToSupervisor,"SEND_JOB_TO_SUPERVISOR",false,true));
            
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileGeneral,true, "GENERALHEADER"));
            FileMenu.SubMenus.Add(new Menu(Strings.MenuFileLogout,"LOGOUT",false,true));
            // The order of these Add calls fixes the default indices: File 0, Edit 1, Document 2,
            // Splitting 3, Navigation 4, Image 5, View 6, Extras 7, Help 8.
            _menu.Add(FileMenu);
            //
            // Edit-Menu
            //
            EditMenu = new Menu(Strings.MenuHeaderEdit, false);
            EditMenu.SubMenus.Add(new Menu(Strings.MenuEditInsertTableRowBeforeCurrent,"INSERT_TABLE_ROW_BEFORE_CURRENT",false,true));
            EditMenu.SubMenus.Add(new Menu(Strings.MenuEditInsertTableRowAfterCurrent, "INSERT_TABLE_ROW_AFTER_CURRENT",false,true));
            EditMenu.SubMenus.Add(new Menu(Strings.MenuEditDeleteRow,"DELETE_TABLE_ROW",false,true));
            EditMenu.SubMenus.Add(new Menu(Strings.MenuViewShowDBDialog, "SHOW_DB_DIALOG",false,true));
            EditMenu.SubMenus.Add(new Menu(Strings.MenuViewCloseDBDialog, "CLOSE_DB_DIALOG",false,true));
            _menu.Add(EditMenu);
            //
            // Document-Menu
            //
            DocumentMenu = new Menu(Strings.MenuHeaderDocument, false);
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentRecreateDocumentResult,"RECREATE_DOCUMENT_RESULT",false,true));
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentDeleteDocument,"DELETE_DOCUMENT",false,true));
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentRestoreDocument,"RESTORE_DOCUMENT",false,true));
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentRevalidate,"REVALIDATE_DOCUMENT",false,true));
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentDeletePage, "DELETE_PAGE", false, true));
            DocumentMenu.SubMenus.Add(new Menu(Strings.MenuDocumentRestorePage, "RESTORE_PAGE", false, true));
            _menu.Add(DocumentMenu);
            //
            // Splitting-Menu
            //
            SplittingMenu = new Menu(Strings.MenuHeaderSplitting, false);
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingMergeWithNextDocument,"MERGE_WITH_NEXT_DOCUMENT",false,true));
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingMergeWithPreviousDocument,"MERGE_WITH_PREVIOUS_DOCUMENT",false,true));
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingSplitAtThisPage,"SPLIT_DOCUMENT",false,true));
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingMergeUntilThisPage, "MERGE_DOCUMENTS_UNTIL_PAGE",false,true));
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingMarkRemainingPageAsAttachment, "MARK_AS_ATTACHMENT",false,true));
            SplittingMenu.SubMenus.Add(new Menu(Strings.MenuSplittingAddAsAttachmentToPreviousDocument, "ADD_TO_PREVIOUS_DOCUMENT_AS_ATTACHMENT",false,true));
            _menu.Add(SplittingMenu);
            //
            // Navigation-Menu
            //
            NavigationMenu = new Menu(Strings.MenuHeaderNavigation, false);
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigateNavigateTo,true, "NAVIGATEHEADER"));
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigateNextFieldGroup,"JUMP_TO_NEXT_FIELDGROUP",false,true));
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigatePreviousFieldGroup,"JUMP_TO_PREV_FIELDGROUP",false,true));
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigateNextErroneousField,"JUMP_TO_NEXT_ERRONEOUS_FIELD",false,true));
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigateNextDocument,"JUMP_TO_NEXT_DOCUMENT",false,true));
            NavigationMenu.SubMenus.Add(new Menu(Strings.MenuNavigatePreviousDocument,"JUMP_TO_PREV_DOCUMENT",false,true));
            _menu.Add(NavigationMenu);
            //
            // Image-Menu
            //
            ImageMenu = new Menu(Strings.MenuHeaderImage, false);
            // Image, View and Extras start with no entries here; any entries they show are added
            // later through AddMenuEntry.
            _menu.Add(ImageMenu);
            //
            // View-Menu
            //
            ViewMenu = new Menu(Strings.MenuHeaderView, false);
            _menu.Add(ViewMenu);
            //
            // Extras-Menu
            //
            ExtrasMenu = new Menu(Strings.MenuHeaderExtras, false);
            _menu.Add(ExtrasMenu);
            //
            // Help-Menu
            //
            HelpMenu = new Menu(Strings.MenuHeaderHelp, false);
            HelpMenu.SubMenus.Add(new Menu(Strings.MenuHelpAboutWebVerify, "SHOW_WEBVERIFY_ABOUTBOX", false, true));
            _menu.Add(HelpMenu);
        }

        /// <summary>
        /// An entryId of zero or less calls the script function without an id; a positive entryId
        /// is passed along with the call.
        /// </summary>
        internal void CallMenuEntry(string functionName, int entryId)
        {
            if(entryId > 0)
                _verifyController.VerifyScripting.CallScript(functionName, true, entryId);
            else
                _verifyController.VerifyScripting.CallScript(functionName, true);
        }

        public void ClearShorcuts()
        {
            _shortcuts.Clear();
        }

        /// <summary>
        /// Adds a menu entry to the toolbar menu
        /// </summary>
        public void AddMenu(string menuName, int index)
        {
            Menu newMenu = new Menu(menuName, false);
            // Inserting shifts every later menu by one, so AddMenu at 2 moves Document to 3. The
            // index must be between 0 and the current count, or List.Insert throws.
            _menu.Insert(index, newMenu);
            this.IsModified = true;
        }

        /// <summary>
        /// Adds a menu entry to the toolbar menu
        /// </summary>
        public Menu AddMenuEntry(string entryName, string FunctionName, int MenuIndex, ref int SubMenuIndex)
        {
            // Remembers the requested position; it is handed back through the ref parameter
            // unchanged unless the entry is appended.
            int ret = SubMenuIndex;
            Menu newMenu = new Menu(entryName, FunctionName, false, true);
            newMenu.IsFromScript = true;
            Menu parentMenu = _menu[MenuIndex];
            //ensure that not set after the allowed position
            SubMenuIndex = Math.Min(SubMenuIndex, parentMenu.SubMenus.Count);
            if (SubMenuIndex != -1)
            {
                parentMenu.SubMenus.Insert(SubMenuIndex, newMenu);
            }
            else
            {
                parentMenu.SubMenus.Add(newMenu);
                // For appends, the new entry's index is written back, so 6 existing entries give
                // 6.
                ret = parentMenu.SubMenus.Count - 1;
            }
            SubMenuIndex = ret;
            this.IsModified = true;
            return newMenu;
        }

        /// <summary>
        /// Adds a submenu entry to the menu entry 
        /// </summary>
        public int AddSubMenuEntry(string EntryName, string FunctionName, int MenuIndex, int ParentPos, int SubMenuIndex)
        {
            // Unlike AddMenuEntry, no clamping is done here: SubMenuIndex must be -1 or within the
            // child list of the entry at ParentPos, or Insert throws.
            Menu newMenu = new Menu(EntryName, FunctionName, true, true);
            newMenu.IsFromScript = true;
            Menu parentMenu = _menu[MenuIndex];
            if (SubMenuIndex != -1)
            {
                parentMenu.SubMenus[ParentPos].SubMenus.Insert(SubMenuIndex, newMenu);
            }
            else
            {
                parentMenu.SubMenus[ParentPos].SubMenus.Add(newMenu);
            }
            this.IsModified = true;
            // Returns the Id assigned to the new Menu rather than its position.
            return newMenu.Id;
        }

        /// <summary>
        /// Fills a response with the serialized menu configuration
        /// </summary>
        public void GetMenu(Response currentResponse)
        {
            // Root element for the whole tree; the recursion hangs each Menu element under its
            // parent's element.
            XmlElement parentMenu = currentResponse.CreateXMLElement("MainMenu", null);
            getMenuConfiguration(_menu, parentMenu, currentResponse);
        }

        /// <summary>
        /// Recursive method for creating the menu configuration
        /// </summary>
        private void getMenuConfiguration(List<Menu> menus, XmlElement parentMenu, Response CurrentResponse)
        {
            // Depth-first: ToXml writes an entry's own data before its children are nested inside
            // it, so the XML mirrors the tree.
            foreach (Menu curMenu in menus)
            {
                XmlElement xmlMenu = CurrentResponse.CreateXMLElement("Menu", parentMenu);
                curMenu.ToXml(xmlMenu);
                getMenuConfiguration(curMenu.SubMenus, xmlMenu, CurrentResponse);
            }
        }

        /// <summary>
        /// Recursive method for setting up the menu visibility configuration
        /// </summary>
        public void LoadMenuStatesConfiguration(List<Menu> menus)
        {
            // Null means start at the top-level list; recursive calls pass each entry's children,
            // so entries at every depth are updated.
            if (menus == null)
            {
                menus = _menu;
            }
            foreach (Menu curMenu in menus)
            {
                // Each entry's enabled flag comes from the configuration, looked up by its command
                // after conversion to the older function name.
                curMenu.IsEnabled = _verifyController.ConfigurationController.IsFunctionEnable(_verifyController.ConfigurationController.convertNewVerifyFunctionNameToOldVerifyFunctionName(curMenu.Command));
                if (curMenu.SubMenus.Count > 0)
                {
                    LoadMenuStatesConfiguration(curMenu.SubMenus);
                }
            }
        }

        /// <summary>
        /// Method for finding menu entry
        /// (Used by scripting for setting the status of a function)
        /// </summary>
        /// <param name="command">The function id</param>
        /// <param name="menus">List of menu items or null (if null all menus will be checked recursively)</param>
        public Menu FindMenuEntryById(string command, List<Menu> menus = null)
        {
            if (menus == null)
            {
                menus = _menu;
            }

            // Pre-order search: an entry is checked before its children and the first match wins.
            // With duplicate commands, the one earliest in the tree is returned, and null is
            // returned when nothing matches.
            foreach (Menu curMenu in menus)
            {
                if (curMenu.Command == command)
                {
                    return curMenu;
                }
                else if (curMenu.SubMenus != null)
                {
                    Menu findSubmenu = FindMenuEntryById(command, curMenu.SubMenus);
                    if (findSubmenu != null)
                    {
                        return findSubmenu;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Set by AddMenu, AddMenuEntry and AddSubMenuEntry, and not cleared by any method of this
        /// class.
        /// </summary>
        public bool IsModified { get; set; }
    }
}
