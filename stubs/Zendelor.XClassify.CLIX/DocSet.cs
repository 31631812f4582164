// Stand-in for the training document set (DocSet) of the mixed-mode CLIX engine (049): imports
// documents from folders into the universe; each file is one document, pages split by form feed.
using System;
using System.IO;
using System.Linq;
using System.Text;

namespace Zendelor.XClassify.CLIX
{
    public class DocSet : IDisposable
    {
        private readonly CLIXRoot _root;

        internal DocSet(CLIXRoot root)
        {
            _root = root;
        }

        /// <summary>Number of documents in the set.</summary>
        public int DocCount { get { return _root._data.Docs.Count; } }

        public void InsertFolder(int classId, string folder)
        {
            InsertFolder(classId, folder, DocImportFlags.None);
        }

        /// <summary>
        /// Imports every file of folder as a document of class classId (which must exist).
        /// UnknownDocsOnly skips files imported before. Returns the number of documents added.
        /// </summary>
        public int InsertFolder(int classId, string folder, DocImportFlags flags)
        {
            _root.checkDisposed("InsertFolder");
            string className = _root.GetClassName(classId);
            string[] files = Directory.GetFiles(folder).OrderBy(f => f, StringComparer.Ordinal).ToArray();
            ClixProgressEventArgs start = new ClixProgressEventArgs(ProgressRunId.eImport, ProgressStepId.eDoc, 0, files.Length);
            start.IsInitEvent = true;
            if (_root.RaiseProgress(start)) return 0;
            int added = 0;
            for (int i = 0; i < files.Length; i++)
            {
                string file = Path.GetFullPath(files[i]);
                if ((flags & DocImportFlags.UnknownDocsOnly) != 0 && _root._data.Docs.Any(d => d.Source == file)) continue;
                byte[][] pages = SplitPages(File.ReadAllBytes(file));
                UniverseDoc doc = new UniverseDoc { DocId = _root._data.NextDocId++, ClassId = classId, Source = file };
                doc.Words = CLIXRoot.WordVector(pages);
                doc.PagePrints = pages.Select(p => CLIXRoot.PrintVector(p)).ToList();
                _root._data.Docs.Add(doc);
                added++;
                _root.RaiseCallback(new ClixCallbackEventArgs(CallBackRunId.Importing, classId, className, doc.DocId, Path.GetFileName(file), (uint)files.Length, (uint)(i + 1), (uint)pages.Length));
                ClixProgressEventArgs step = new ClixProgressEventArgs(ProgressRunId.eImport, ProgressStepId.eDoc, i + 1, files.Length);
                if (_root.RaiseProgress(step))
                {
                    ClixProgressEventArgs cancel = new ClixProgressEventArgs(ProgressRunId.eImport, ProgressStepId.eDoc, i + 1, files.Length);
                    cancel.IsCancelEvent = true;
                    _root.RaiseProgress(cancel);
                    return added;
                }
            }
            ClixProgressEventArgs finish = new ClixProgressEventArgs(ProgressRunId.eImport, ProgressStepId.eDoc, files.Length, files.Length);
            finish.IsFinishEvent = true;
            _root.RaiseProgress(finish);
            return added;
        }

        public void InsertTree(string rootFolder)
        {
            InsertTree(rootFolder, DocImportFlags.None);
        }

        /// <summary>
        /// Imports each sub-folder of rootFolder as the class of its name (created unless
        /// KnownClassesOnly is set, which skips folders of unknown classes).
        /// </summary>
        public int InsertTree(string rootFolder, DocImportFlags flags)
        {
            _root.checkDisposed("InsertTree");
            int added = 0;
            foreach (string dir in Directory.GetDirectories(rootFolder).OrderBy(d => d, StringComparer.Ordinal))
            {
                string name = Path.GetFileName(dir);
                bool known = _root._data.Classes.Any(c => c.Name == name);
                if (!known && (flags & DocImportFlags.KnownClassesOnly) != 0) continue;
                added += InsertFolder(_root.AddClass(name), dir, flags);
            }
            return added;
        }

        internal static byte[][] SplitPages(byte[] data)
        {
            return Encoding.UTF8.GetString(data).Split('\f').Select(p => Encoding.UTF8.GetBytes(p)).ToArray();
        }

        public void Dispose()
        {
        }
    }
}
