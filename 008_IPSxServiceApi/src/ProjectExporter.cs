/*
 * Packs managed projects into one zip archive in the background and then lets the user choose
 * where to save it. Export shows a cancellable progress window and starts a task running
 * ExportProjects, which builds a temporary zip. On success, a continuation hands the temp path to
 * EndExportProjects on the UI dispatcher. On failure, another continuation closes the window and
 * rethrows, unless a TaskCanceledException is among the errors. The token field is shared between
 * Export and the background work, and destinationFolder carries the last save folder into later
 * exports on the same instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;

using IPSxCore;
using IPSxControls;

using Microsoft.Win32;
using System.IO;

using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public class ProjectExporter
    {
        private IEnumerable<ManagedProject> projects;
        private CancellationToken token;
        private IEnumerable<ManagedProject> Projects { get { return projects; } }

        private string destinationFolder = string.Empty;

        public ProjectExporter(IEnumerable<ManagedProject> projects)
        {
            this.projects = projects;
        }

        private void storeFiles(string source, string name, ZipStorer zip)
        {
            storeFiles(source, source, name, zip);
        }

        /// <summary>
        /// Recurses through source, storing each file uncompressed under name plus its path
        /// relative to radical. For example, radical C:\R\Projects\7, file
        /// C:\R\Projects\7\sub\a.xml and name Proj give the entry Proj\sub\a.xml.
        /// </summary>
        private void storeFiles(string source, string radical, string name, ZipStorer zip)
        {
            foreach (var file in Directory.EnumerateFiles(source))
            {
                var zippedName = file.Replace(radical, string.Empty).TrimStart('\\');
                var filenameInZip = Path.Combine(name, zippedName);
                zip.AddFile(ZipStorer.Compression.Store, file, filenameInZip, string.Empty);
            }

            foreach (var directory in Directory.EnumerateDirectories(source))
            {
                storeFiles(directory, radical, name, zip);
            }
        }

        /// <summary>
        /// Returns without a dialog when the temp path is empty or the file is gone. If the user
        /// confirms, the zip moves to the chosen path and its folder is remembered; if the user
        /// cancels, the temp file is deleted.
        /// </summary>
        private void EndExportProjects(string tempFileName, string fileName)
        {
            if (string.IsNullOrEmpty(tempFileName))
                return;
            if (!File.Exists(tempFileName))
                return;

            string resultFilename = null;
            var saveFileDialog = new SaveFileDialog();
            String title;
            Babl.TryGetString("ExportSimple", out title);
            saveFileDialog.Title = string.IsNullOrEmpty(title) ? Babl.GetString("ExportSimple") : title;
            saveFileDialog.FileName = fileName;
            saveFileDialog.DefaultExt = ".zip";
            saveFileDialog.Filter = Babl.GetString("ZipFiles") + "|*.zip";
            // Offers the last save folder only while it still exists, otherwise the desktop.
            var initialDirectory = !string.IsNullOrEmpty(destinationFolder) && Directory.Exists(destinationFolder) ? destinationFolder :
                                        Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            saveFileDialog.InitialDirectory = initialDirectory;

            if (saveFileDialog.ShowDialog() == true)
            {
                resultFilename = saveFileDialog.FileName;
                destinationFolder = Path.GetDirectoryName(resultFilename);
                FileIO.TryMove(tempFileName, resultFilename, true, true, 10);
            }
            else
            {
                FileIO.TryDelete(tempFileName);
            }
        }

        /// <summary>
        /// Locks each project before reading its files and unlocks it in the finally block, even
        /// when storing fails. A project that can't be locked aborts the whole export with a
        /// localized error naming it.
        /// </summary>
        private string ExportProjects()
        {
            bool delete = true;
            ZipStorer zip = null;
            var tempFileName = Path.GetTempFileName();
            try
            {
                var service = ManagedProjectServiceFacade.LocalService;
                zip = ZipStorer.Create(tempFileName);
                foreach (var p in projects)
                {
                    if(!service.TryLockProject(p, true))
                        throw new Exception(string.Format(Babl.GetString("ManagedProjectLockedError"), p.Name));

                    try
                    {
                    // The source folder is LocalRepositoryPath\Projects\<id>, narrowed to
                    // Versions\<last version id> when the project has versions. A project without
                    // that folder adds no entries but is still logged.
                    var path = Path.Combine(ProjectManager.LocalRepositoryPath, "Projects", p.Id.ToString());
                    if (p.Versions != null && p.Versions.Any())
                    {
                        var version = p.LastVersion;
                        if (version == null)
                            throw new Exception(Babl.GetString("LastVersionError"));
                        path = Path.Combine(path, "Versions", version.Id.ToString());
                    }

                    if (Directory.Exists(path))
                        storeFiles(path, p.Name, zip);
                    }
                    finally
                    {
                        service.TryUnlockProject(p, false);
                    }

                    service.Log(Babl.GetString("Exported"), p.Name, null, null, null);

                    // Cancellation is checked once per project, after the project has been written
                    // and logged.
                    if (token.IsCancellationRequested)
                        token.ThrowIfCancellationRequested();
                }
                // Clearing the flag keeps the finished temp file. An exception before this point
                // leaves the flag set, so the finally block deletes the partial zip after closing
                // it.
                delete = false;
                return tempFileName;
            }
            finally
            {
                if(zip != null)
                {
                    zip.Close();
                    if (delete)
                        FileIO.TryDelete(tempFileName);
                }
            }
        }

        public void Export()
        {
            if (projects == null || !projects.Any())
                return;

            var tokenSource = new CancellationTokenSource();
            token = tokenSource.Token;
            // The first project's name becomes the suggested file name.
            var fileName = projects.First().Name;

            IdrsProgressWindow.Show(Babl.GetString("ExportingProjects"), Babl.GetString("Exporting"),
                () => { tokenSource.Cancel();}, null, 100, true, false);

            var task = new Task<string>(() => { return ExportProjects(); });
            task.ContinueWith(t => { IdrsProgressWindow.Close(); Application.Current.Dispatcher.Invoke(() => { EndExportProjects(t.Result, fileName); }); },
                TaskContinuationOptions.AttachedToParent | TaskContinuationOptions.NotOnFaulted | TaskContinuationOptions.NotOnCanceled);
            task.ContinueWith(t => { IdrsProgressWindow.Close(); if(t.Exception.InnerExceptions != null && t.Exception.InnerExceptions.Count > 0)
                    foreach(var e in t.Exception.InnerExceptions)
                        if(e is TaskCanceledException)
                            return;
                throw t.Exception; },
                TaskContinuationOptions.AttachedToParent | TaskContinuationOptions.NotOnRanToCompletion | TaskContinuationOptions.NotOnCanceled);
            task.Start();
        }
    }
}
