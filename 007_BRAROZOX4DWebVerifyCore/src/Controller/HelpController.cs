/*
 * Finds online help documents under a configured root folder, turns them into entries of the web
 * client's help menu, and serves the files behind those entries. LoadHelpFiles starts a background
 * thread that lazily creates the HelpManager through EnsureInitialized. That thread collects each
 * help item's visible documents for the user's language into helpItems, inserts them into the help
 * menu under the configuration lock, and then tells clients the configuration changed. GetHelpFile
 * later answers requests for those menu URLs by reading files from the same root directory. The
 * root path and the manager are set under _initializationLock and shared by both paths.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using BRAROZO.X4D.OnlineHelp;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    public class HelpController
    {
        #region HelpDocumentDescription
        /// <summary>
        /// Node of the help menu tree. The two-argument constructor makes a leaf holding one
        /// document and its label, and the label-only constructor makes a group whose SubItems list
        /// starts empty. IsSubmenu depends only on whether SubItems was created, so a leaf never
        /// has children.
        /// </summary>
        private class HelpDocumentDescription
        {
            public HelpDocumentDescription(HelpDocument helpDocument, string label)
            {
                HelpDocument = helpDocument;
                Label = label;
            }

            public HelpDocumentDescription(string label)
            {
                SubItems = new List<HelpDocumentDescription>();
                Label = label;
            }

            public HelpDocument HelpDocument { get; private set; }
            public string Label { get; private set; }
            public List<HelpDocumentDescription> SubItems { get; private set; }

            public bool IsSubmenu { get { return SubItems != null; } }
        } 
        #endregion

        VerifyController _verifyController;
        HelpManager helpManager;
        string _rootDirectory;
        /// <summary>
        /// Filled by LoadHelpFiles and read by AddHelpToMenu; each LoadHelpFiles run appends to
        /// this list rather than starting a new one.
        /// </summary>
        List<HelpDocumentDescription> helpItems= new List<HelpDocumentDescription>();
        /// <summary>
        /// Guards the setup of helpManager and _rootDirectory, since both the loading thread and
        /// GetHelpFile call EnsureInitialized.
        /// </summary>
        object _initializationLock = new object();

        public HelpController(VerifyController verifyController)
        {
            this._verifyController = verifyController;
        }

        /// <summary>
        /// Reads the help root from the global parameter inside Platform.Invoke and creates the
        /// HelpManager only when that path is non-empty. While helpManager stays null, because the
        /// path is empty or an exception was logged, every later call repeats the attempt. Once the
        /// manager is set, calls return without doing anything.
        /// </summary>
        private void EnsureInitialized()
        {
            lock (_initializationLock)
            {
                if (helpManager == null)
                {
                    try
                    {
                        _verifyController.Platform.Invoke(() => { _rootDirectory = (string)_verifyController.Platform.DCoreController.Config.GetGlobalParameter(".OnlineHelp-Path"); });
                        if (!String.IsNullOrEmpty(_rootDirectory))
                        {
                            // The third argument is a cache folder under the machine-wide common
                            // application data folder.
                            helpManager = new HelpManager(
                                "WebVerify", // Folder where Anywhere can find the configuration files
  
                                _rootDirectory, // Specify the RootDirectory where Anywhere can find the online help files 
                                System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Zendelor", "DocumentationCache") // Specify the DocumentationCache, where Anywhere will decompress documents temporarily. This also specifies 
                                               // the PATH to be used in the web interface
                            );
                        }
                    }
                    catch (Exception e)
                    {
                        Logger.Instance.LogException(e);
                        helpManager = null;
                    }
                }
            }
        }

        /// <summary>
        /// Appends one help item's documents to helpItems. When isSubmenu is true, the documents
        /// become children of one group named after the first document's MenuText, and each child
        /// is labelled with the display name of its first included language. Otherwise every
        /// document becomes its own top-level entry labelled with its MenuText.
        /// </summary>
        private void _AddToHelpList(ICollection<HelpDocument> docs, string langCode, bool isSubmenu)
        {
            HelpDocumentDescription subMenu = null;
            if (isSubmenu)
            {
                // An empty list gives First() nothing to name the group with, so no group is
                // created.
                if (!docs.Any())
                {
                    return;
                }
         
                subMenu = new HelpDocumentDescription(docs.First().MenuText);
                helpItems.Add(subMenu);
            }

            foreach (var doc in docs)
            {
                Logger.Instance.LogDebug("Help document found and added: " + doc.MenuText + " (" + doc.FilePath + ")");
                if (isSubmenu)
                {
                    // This label is kept when the culture lookup throws, for example for an
                    // unknown language tag or a document with no languages.
                    string label = "unknown language";
                    try
                    {
                        label = CultureInfo.GetCultureInfo(doc.IncludedLanguages.First()).DisplayName;
                    }
                    catch (Exception e)
                    {
                        Logger.Instance.LogException(e);
                    }

                    subMenu.SubItems.Add(new HelpDocumentDescription(doc, label));
                }
                else
                {
                    helpItems.Add(new HelpDocumentDescription(doc, doc.MenuText));
                }
            }
        }

        /// <summary>
        /// Runs the whole load on a new named thread so the caller does not wait for file
        /// discovery. The language code is cut at its first hyphen, so "de-CH" gives "de" and "en"
        /// stays "en". An exception anywhere in the thread is logged and ends the load.
        /// </summary>
        public void LoadHelpFiles()
        {
            new Thread(() =>
            {
                try
                {
                    var lang = _verifyController.LanguageCode;
                    int ind = lang.IndexOf("-");
                    string langCode = ind > -1 ? lang.Substring(0, ind) : lang;
                    EnsureInitialized();
                    Logger.Instance.LogDebug("Language Id for finding additional help files: {0}", langCode);
                    if (helpManager != null)
                    {
                        foreach (var helpitem in helpManager.HelpItems)
                        {
                            Logger.Instance.LogDebug("Potential Helpitem found: " + helpitem.Name);
                            var docs = helpitem.GetVisibleHelpDocuments(langCode);
                            _AddToHelpList(docs, langCode, helpitem.ShowAllDocuments);
                        }
                        // The component configuration reload and the help menu insertion run under
                        // one lock on the configuration's SyncRoot. Only after both are done are
                        // clients told through ConfigurationChanged.
                        lock (_verifyController.ConfigurationController.SyncRoot)
                        {
                            _verifyController.ConfigurationController.LoadComponentConfiguration(false);
                            AddHelpToMenu(_verifyController.MenuController.HelpMenu);
                        }
                        _verifyController.EventController.FireClientEvent("ConfigurationChanged", null);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Instance.LogException(ex);
                }
                
            })
            {Name = "WV HelpController"}.Start();
        }

        /// <summary>
        /// Builds a menu entry whose URL is "GetHelpFile" plus the document path, with backslashes
        /// turned into slashes and a leading slash added if missing. For example, docs\guide.pdf
        /// becomes "GetHelpFile/docs/guide.pdf", which GetHelpFile later resolves against the help
        /// root.
        /// </summary>
        private void _AddHelpItemToMenu(HelpDocumentDescription helpitem, Menu helpmenu, int idx, string styleIdentifier = "")
        {
            var url = helpitem.HelpDocument.FilePath.Replace("\\", "/");
            if (!url.StartsWith("/"))
            {
                url = "/" + url;
            }
            helpmenu.SubMenus.Insert(idx,
                new Menu(helpitem.Label,
                        "GetHelpFile" + url, false, true, null)
                        { IsExternalUrl = true , StyleIdentifier = styleIdentifier});
        }

        /// <summary>
        /// Copies the collected helpItems into the given menu and does nothing while no HelpManager
        /// exists. Top-level entries and groups are each inserted at Count - 1, just before the
        /// menu's current last entry, so they keep their collected order ahead of that entry. This
        /// needs the menu to hold at least one entry, and any exception is logged and stops the
        /// remaining insertions.
        /// </summary>
        public void AddHelpToMenu(Menu helpmenu)
        {
            try
            {
                if (helpManager != null)
                {
                    foreach (var helpitem in helpItems)
                    {
                        if (!helpitem.IsSubmenu)
                        {
                            // The style identifier is the document's file name with spaces, dots
                            // and backslashes removed, so "User Guide.pdf" gives "UserGuidepdf".
                            _AddHelpItemToMenu(helpitem, helpmenu, helpmenu.SubMenus.Count - 1, Path.GetFileName(helpitem.HelpDocument.AbsoluteFilePath).Replace(" ", "").Replace(".", "").Replace(@"\", ""));
                        }
                        else
                        {
                            var submenu = new Menu(helpitem.Label, false, null);
                            foreach (var subitem in helpitem.SubItems)
                            {
                                // Inside a group the children are appended at the end, so they
                                // keep their order.
                                _AddHelpItemToMenu(subitem, submenu, submenu.SubMenus.Count, "");
                            }

                            helpmenu.SubMenus.Insert(helpmenu.SubMenus.Count - 1, submenu);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Instance.LogException(ex);
            }
        }

        /// <summary>
        /// Returns the bytes and content type of a help file given by a path relative to the help
        /// root, as used in the GetHelpFile URLs. Leading slashes and backslashes are stripped
        /// before combining, so "/img/a.png" maps to img\a.png under the root. The outputs start as
        /// an empty array and application/octet-stream, and they stay that way when no root is
        /// configured or when reading fails, because the exception is only logged.
        /// </summary>
        public void GetHelpFile(string path, out byte[] blobby, out string contentType)
        {
            EnsureInitialized();
            blobby = new byte[0];
            contentType = "application/octet-stream";
            try
            {
                if (!String.IsNullOrEmpty(_rootDirectory))
                {
                    string combined = Path.GetFullPath(Path.Combine(_rootDirectory, path.TrimStart('/', '\\')));
                    // The separator appended to the root makes the prefix test match whole folder
                    // names. With root C:\Help the prefix is C:\Help\, so C:\HelpOld\x.htm fails
                    // while C:\Help\x.htm passes. A request containing .. that resolves above the
                    // root also fails.
                    string rootPrefix = Path.GetFullPath(_rootDirectory).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
                    //just to be sure:
                    if (combined.StartsWith(rootPrefix, StringComparison.OrdinalIgnoreCase))
                    {
                        blobby = File.ReadAllBytes(combined);
                        // The type is chosen by a case-sensitive suffix on the requested path, so
                        // "A.PNG" falls through to application/octet-stream.
                        if (path.EndsWith(".css"))
                        {
                            contentType = "text/css";
                        }
                        else if (path.EndsWith(".png"))
                        {
                            contentType = "image/png";
                        }
                        else if (path.EndsWith(".gif"))
                        {
                            contentType = "image/gif";
                        }
                        else if (path.EndsWith(".jpeg") || path.EndsWith(".jpg"))
                        {
                            contentType = "image/jpeg";
                        }
                        else if (path.EndsWith(".html") || path.EndsWith(".htm"))
                        {
                            contentType = "text/html";
                        }
                        else if (path.EndsWith(".pdf"))
                        {
                            contentType = "application/pdf";
                        }
                        else
                        {
                            contentType = "application/octet-stream";
                        }
                    }
                    else
                    {
                        // A path that resolves outside the root gets no data and this marker
                        // content type instead of a file.
                        blobby = new byte[0];
                        contentType = "was-a/nice-try";
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Instance.LogException(ex);
            }
        }
    }
}
