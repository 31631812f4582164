/*
 * Mirrors a remote folder of help files into a local cache, parses each cached *.x4dhlp.xml file
 * and serves the results as help items for one component. The constructor runs three steps in a
 * fixed order: copy newer remote files, load the help files, then apply the component's ordering
 * from config.xml. Documents are grouped into items by lowercased Name, and the first document of
 * an item supplies the item's sort index and show-all flag. Language and component filtering
 * happen only when GetVisibleHelpDocuments is called.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Xml;


namespace BRAROZO.X4D.OnlineHelp
{
    /// <summary>
    /// A named help topic that may hold one document per language; HelpManager casts every item
    /// back to VHelpItem, so only that type works with it.
    /// </summary>
    public interface HelpItem
    {
        string Name { get; }
        bool ShowAllDocuments { get; }
        List<HelpDocument> GetVisibleHelpDocuments(string language);
        List<HelpDocument> GetAllHelpDocuments();
        HelpDocument GetHelpDocumentByLanguage(string language);
    }

    /// <summary>
    /// One help description file: the file it points to, the languages it applies to and whether
    /// the current component may show it.
    /// </summary>
    public interface HelpDocument
    {
        string MenuText { get; }
        IList<string> IncludedLanguages { get; } //en-US
        IList<string> ExcludedLanguages { get; }
        string FilePath { get; }
        string AbsoluteFilePath { get; }
        bool IsAvailableInCurrentComponent { get; }
    }

    public class HelpManager
    {
        private const string X4DHelpFileExtension = ".x4dhlp.xml";

        private const string ConfigFileName = "config.xml";

        /// <summary>
        /// Keyed by lowercased document Name, so names that differ only in case share one item.
        /// </summary>
        private Dictionary<string, HelpItem> helpitems = new Dictionary<string, HelpItem>();


        #region VHelpItem
        /// <summary>
        /// Groups documents with the same Name; list order is the order ReadHelpFiles met the
        /// files, and it decides language fallback, sort index and show-all flag.
        /// </summary>
        private class VHelpItem : HelpItem
        {
            private List<HelpDocument> _helpDocumentList = new List<HelpDocument>();

            public VHelpItem(string helpName)
            {
                this.Name = helpName;
            }

            public string Name { get; private set; }

            public void AddHelpDocument(HelpDocument helpDocument)
            {
                _helpDocumentList.Add(helpDocument);
            }

            /// <summary>
            /// Returns the internal list itself, so a caller that changes it changes the item.
            /// </summary>
            public List<HelpDocument> GetAllHelpDocuments()
            {
                return this._helpDocumentList;
            }

            /// <summary>
            /// Returns the first document in list order that fits the language, or null. Codes
            /// compare case-insensitively with underscores treated as hyphens, so "de_DE" matches
            /// "de-de". A document without included languages fits every language not on its
            /// exclude list; one with included languages fits only those.
            /// </summary>
            public HelpDocument GetHelpDocumentByLanguage(string language)
            {
                foreach (HelpDocument doc in _helpDocumentList)
                {
                    if (doc.IncludedLanguages.Count == 0)
                    {
                        bool excluded = false;
                        foreach (string langExc in doc.ExcludedLanguages)
                        {
                            if (language.Replace("_", "-").ToLower() == langExc.Replace("_", "-").ToLower())
                            {
                                excluded = true;
                            }
                        }
                        if (excluded)
                        {
                            continue;
                        }
                        return doc;                        
                    }
                    else
                    {
                        foreach (string langInc in doc.IncludedLanguages)
                        {
                            if (language.Replace("_", "-").ToLower() == langInc.Replace("_", "-").ToLower())
                                return doc;
                        }
                    }
                }

                return null;
                
            }

            /// <summary>
            /// Read from the first document, whose value ReadConfigFile may overwrite, so the
            /// config order shows up here.
            /// </summary>
            public int SortIndex
            {
                get
                {
                    if (this._helpDocumentList.Count == 0)
                        return int.MinValue;
                    else
                        return ((VHelpDocument)this._helpDocumentList[0]).SortIndex;
                }
            }

            /// <summary>
            /// Only the first document's ShowAllLanguages attribute counts; later documents' values
            /// have no effect.
            /// </summary>
            public bool ShowAllDocuments
            {
                get
                {
                    if (this._helpDocumentList.Count == 0)
                        return false;
                    else
                        return ((VHelpDocument)this._helpDocumentList[0]).ShowAllDocuments;
                }
            }

            /// <summary>
            /// In show-all mode every document is returned, with the first one listing the language
            /// moved to the front; otherwise the list holds at most the single
            /// GetHelpDocumentByLanguage match. Documents the current component may not show are
            /// then removed. The result is a new list each call.
            /// </summary>
            public List<HelpDocument> GetVisibleHelpDocuments(string language)
            {
                List<HelpDocument> retlist;

                if (this.ShowAllDocuments)
                {
                    retlist = new List<HelpDocument>(this.GetAllHelpDocuments());
                    //Verschieben des at this.Language verfügbaren Sprachbasierten Doucments entprechend der Ordnung ganz nach oben
                    for (int i = 1; i < retlist.Count; i++)
                    {
                        // Starts at 1 because index 0 is already in front; Contains here is exact
                        // and case-sensitive. Only the first match moves, e.g. [A, B(de-DE),
                        // C(de-DE)] for "de-DE" becomes [B, A, C].
                        HelpDocument d = retlist[i];
                        if (d.IncludedLanguages.Contains(language))
                        {
                            retlist.RemoveAt(i);
                            retlist.Insert(0, d);
                            break;
                        }
                    }
                }
                else
                {
                    retlist = new List<HelpDocument>();
                    HelpDocument item = this.GetHelpDocumentByLanguage(language);
                    if (item != null)
                        retlist.Add(item);
                }

                // Runs backwards so RemoveAt does not shift entries still to be checked.
                for (int i = retlist.Count - 1; i >= 0; i--)
                {
                    if (!retlist[i].IsAvailableInCurrentComponent)
                    {
                        retlist.RemoveAt(i);
                    }
                }

                return retlist;
            }
        }
        #endregion

        #region VHelpDocument
        private class VHelpDocument : HelpDocument
        {
            /// <summary>
            /// Lowercased at load; an empty list means the document is shown in no component.
            /// </summary>
            private IList<string> _availableInComponents = new List<string>();

            private HelpManager _manager;

            /// <summary>
            /// xmlFile is the full local path, relativePath the file's folder relative to the cache
            /// root. Missing elements fall back to an empty name and menu text and a sort index of
            /// 0, but a non-numeric SortIndex or a missing root element throws, and ReadHelpFiles
            /// then skips the file.
            /// </summary>
            public VHelpDocument(string xmlFile, string relativePath, HelpManager manager)
            {
                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, loading does not fetch external DTDs or entities.
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(xmlFile);
                _manager = manager;
                // Files without a Name element all get the empty name and so share one item.
                this.Name = HelpManager.GetStringValueFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.Name, "");
                this.MenuText = HelpManager.GetStringValueFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.MenuText, "");

                this.IncludedLanguages = HelpManager.GetStringValuesFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.IncludeLanguage, HelpFileXMLKeys.CodeAttr);

                this.ExcludedLanguages = HelpManager.GetStringValuesFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.ExcludeLanguage, HelpFileXMLKeys.CodeAttr);

                this.SortIndex = int.Parse(HelpManager.GetStringValueFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.SortIndex, "0"));

                // Both paths join with the platform's separator; the relative path is the help
                // file's folder below the local root.
                this.AbsoluteFilePath = Path.GetDirectoryName(xmlFile) + Path.DirectorySeparatorChar + HelpManager.GetStringValueFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.File, null);
                // If the File element is missing, null joins as an empty string and both paths end
                // in the separator.
                this.FilePath = relativePath + Path.DirectorySeparatorChar + HelpManager.GetStringValueFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.File, null);
                this._availableInComponents = HelpManager.GetStringValuesFromXMLDocumemt(xmlDoc, HelpFileXMLKeys.HelpFileRoot + '/' + HelpFileXMLKeys.AvailableInComponent, HelpFileXMLKeys.NameAttr);
                for (int i = 0; i < this._availableInComponents.Count; i++)
                {
                    this._availableInComponents[i] = this._availableInComponents[i].ToLower();
                }

                XmlNode attrib = xmlDoc.SelectSingleNode(HelpFileXMLKeys.HelpFileRoot, HelpManager.GetNamespaceManager(xmlDoc)).Attributes.GetNamedItem(HelpFileXMLKeys.ShowAllLanguagesAttr);
                this.ShowAllDocuments = (attrib != null && attrib.Value == "1");
            }

            public string MenuText { get; set; }

            public IList<string> IncludedLanguages { get; set; }

            public IList<string> ExcludedLanguages { get; set; }

            public string AbsoluteFilePath { get; set; }

            public string FilePath { get; set; }

            public bool IsAvailableInCurrentComponent
            {
                get
                {
                    // Both sides are lowercased, so component names match regardless of case.
                    return _availableInComponents.Contains(_manager.ComponentName.ToLower());
                }
            }

            public string Name { get; set; }

            public int SortIndex { get; set; }

            public bool ShowAllDocuments { get; set; }


        }
        #endregion

        /// <summary>
        /// All file work happens here; I/O errors while synchronizing or loading config.xml leave
        /// the constructor, while errors in single help files are only traced.
        /// </summary>
        public HelpManager(string componentName, string rootPathRemote, string rootPathLocal = null)
        {
            // Without a cache folder, the machine-wide program data folder is used (C:\ProgramData on Windows).
            this.RootPathLocal = rootPathLocal ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Zendelor", "DocumentationCache");
            this.RootPathRemote = rootPathRemote;
            this.ComponentName = componentName;
            // Reading uses the local copies that synchronization just refreshed, and the config
            // step rewrites sort indices of items that reading created, so this order is required.
            this.SynchronizeHelpFiles();
            this.ReadHelpFiles();
            this.ReadConfigFile();
        }

        /// <summary>
        /// Copies each remote file to the same relative path under the local root, creating folders
        /// and overwriting older copies. A missing local file reports the earliest possible write
        /// time, so it is always copied; files removed remotely stay in the cache.
        /// </summary>
        protected void SynchronizeHelpFiles()
        {
            foreach (string file in this.EnumerateFiles(this.RootPathRemote))
            {
                string sourceFile = this.RootPathRemote + '/' + file;
                string destFile = this.RootPathLocal + '/' + file;
                if (!File.Exists(sourceFile) || File.GetLastWriteTime(sourceFile) > File.GetLastWriteTime(destFile))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(destFile));
                    File.Copy(sourceFile, destFile, true);
                }
            }
        }

        /// <summary>
        /// Collects paths relative to the start folder, each beginning with '/', e.g.
        /// "/guides/setup.x4dhlp.xml"; subfolders are walked before the folder's own files.
        /// </summary>
        private void _EnumerateFiles(string path, List<string> reslist, string relpath)
        {
            foreach (string sdir in Directory.GetDirectories(path))
            {
                this._EnumerateFiles(sdir, reslist, relpath + '/' + Path.GetFileName(sdir));
            }
            foreach (string file in Directory.GetFiles(path))
            {
                reslist.Add(relpath + '/' + Path.GetFileName(file));
            }
        }

        private List<string> EnumerateFiles(string path)
        {
            List<string> reslist = new List<string>();
            this._EnumerateFiles(path, reslist, "");

            return reslist;
        }

        private void ReadHelpFiles()
        {
            foreach (string file in this.EnumerateFiles(this.RootPathLocal))
            {
                // Matches any lowercased file name containing the extension; documents with the
                // same name are appended to one item in enumeration order, and the item keeps the
                // first document's casing.
                if (Path.GetFileName(file).ToLower().IndexOf(HelpManager.X4DHelpFileExtension) >= 0)
                {
                    try
                    {
                        VHelpDocument xdoc = new VHelpDocument(this.RootPathLocal + '/' + file, Path.GetDirectoryName(file), this);
                        HelpItem item;
                        if (!this.helpitems.TryGetValue(xdoc.Name.ToLower(), out item))
                            helpitems.Add(xdoc.Name.ToLower(), item = new VHelpItem(xdoc.Name));
                        ((VHelpItem)item).AddHelpDocument(xdoc);
                    }
                    catch (Exception ex)
                    {
                        // A broken file is skipped so the remaining files still load.
                        Trace.WriteLine("Error due read file: " + this.RootPathLocal + '/' + file + ". Exception: " + ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Gives the first document of each listed item a sort index of int.MinValue plus its
        /// position, e.g. the third name gets int.MinValue + 2, so listed items sort ahead of
        /// ordinary sort indices, in config order. Unknown names are ignored; without config.xml
        /// nothing changes.
        /// </summary>
        private void ReadConfigFile()
        {
            List<string> orderlst = new List<string>();

            string configPath = this.RootPathLocal + '/' + HelpManager.ConfigFileName;
            if (File.Exists(configPath))
            {
                XmlDocument cfgDoc = new XmlDocument();
                cfgDoc.XmlResolver = null;
                cfgDoc.Load(configPath);
                foreach (XmlNode compnode in cfgDoc.SelectNodes("//" + HelpFileConfigXMLKeys.Component, HelpManager.GetNamespaceManager(cfgDoc)))
                {
                    XmlAttribute retNameAttribute = compnode.Attributes[HelpFileConfigXMLKeys.NameAttr];
                    // Case-insensitive; names from every matching Component element are appended
                    // in document order.
                    if (retNameAttribute.Value.ToLower() == this.ComponentName.ToLower())
                    {
                        foreach (XmlNode hdnode in compnode.SelectNodes(HelpFileConfigXMLKeys.HelpDocument, HelpManager.GetNamespaceManager(cfgDoc)))
                        {
                            // Lowercased so it matches the helpitems keys.
                            string helpname = hdnode.Attributes.GetNamedItem(HelpFileConfigXMLKeys.NameAttr).Value.ToLower();
                            orderlst.Add(helpname);
                        }
                    }
                }
            }

            for (int i = 0; i < orderlst.Count; i++)
            {
                string helpname = orderlst[i];
                // A name listed twice ends with its later position, since that is written last.
                if (helpitems.ContainsKey(helpname))
                {
                    VHelpItem item = (VHelpItem)this.helpitems[helpname];
                    if (item.GetAllHelpDocuments().Count > 0)
                    {
                        VHelpDocument doc = (VHelpDocument)item.GetAllHelpDocuments()[0];
                        doc.SortIndex = int.MinValue + i;
                    }
                }
            }
        }

        #region properties

        public string ComponentName { get; private set; }

        public string RootPathRemote { get; private set; }

        public string RootPathLocal { get; private set; }

        /// <summary>
        /// A new list each call, sorted ascending by SortIndex; List.Sort is not stable, so equal
        /// indices may come out in any order.
        /// </summary>
        public List<HelpItem> HelpItems
        {
            get
            {
                List<HelpItem> retlist = new List<HelpItem>(this.helpitems.Values);
                retlist.Sort(delegate(HelpItem h1, HelpItem h2) { return ((VHelpItem)h1).SortIndex.CompareTo(((VHelpItem)h2).SortIndex); });
                return retlist;
            }
        }
        #endregion

        /// <summary>
        /// Registers both prefixes so XPath built from either key class resolves; a fresh manager
        /// is made per call.
        /// </summary>
        private static XmlNamespaceManager GetNamespaceManager(XmlDocument xmlDocument)
        {
            XmlNamespaceManager ns = new XmlNamespaceManager(xmlDocument.NameTable);
            ns.AddNamespace(HelpFileXMLKeys.NSPrefix, HelpFileXMLKeys.NS);
            ns.AddNamespace(HelpFileConfigXMLKeys.NSPrefix, HelpFileConfigXMLKeys.NS);
            return ns;
        }

        /// <summary>
        /// Returns the inner text of the first node the XPath finds, or defaultValue when nothing
        /// matches.
        /// </summary>
        private static string GetStringValueFromXMLDocumemt(XmlDocument xmlDocument, string keyName, string defaultValue = null)
        {
            XmlNode node = xmlDocument.SelectSingleNode(keyName, GetNamespaceManager(xmlDocument));
            if (node == null)
                return defaultValue;
            else
                return node.InnerText;
        }

        /// <summary>
        /// Collects the named attribute from every matching node, skipping nodes without it; empty
        /// when nothing matches.
        /// </summary>
        private static IList<string> GetStringValuesFromXMLDocumemt(XmlDocument xmlDocument, string keyName, string attributeName)
        {
            List<string> retlst = new List<string>();
            foreach (XmlNode node in xmlDocument.SelectNodes(keyName, GetNamespaceManager(xmlDocument)))
            {
                var item = node.Attributes.GetNamedItem(attributeName);
                if (item != null)
                    retlst.Add(item.Value);
            }
            return retlst;
        }
    }
}
