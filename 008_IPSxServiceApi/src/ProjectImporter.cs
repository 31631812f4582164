/*
 * Imports a project from a zip archive. The archive is unpacked into a fresh folder under the
 * projects path, and the project.ipsx there is loaded, renamed to the folder name, saved and
 * registered with the managed project service. OpenImportProjectsDialog supplies the archive path,
 * ImportProjects drives the steps and ExtractProject does the unpacking. When DeletingCallback is
 * set, it receives the display name of each imported project afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

using IPSxCore;

using Microsoft.Win32;

using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public class ProjectImporter
    {
        private IEnumerable<ManagedProjectTO> projects;
        public Action<string> DeletingCallback { get; set; }
        public CancellationTokenSource TokenSource { get; set; }
        private IEnumerable<ManagedProjectTO> Projects { get { return projects; } }

        public ProjectImporter(IEnumerable<ManagedProjectTO> projects)
        {
            this.projects = projects;
        }
        /// <summary>
        /// Returns the chosen zip path, or an empty string when the dialog is dismissed.
        /// </summary>
        public string OpenImportProjectsDialog()
        {
            var zipPath = string.Empty;
            var openFileDialog = new OpenFileDialog();
            openFileDialog.DefaultExt = ".zip";
            openFileDialog.Filter = Babl.GetString("ZipFiles") + "|*.zip";

            if (openFileDialog.ShowDialog() == true)
            {
                zipPath = openFileDialog.FileName;
            }
            return zipPath;
        }

        public List<ManagedProject> ImportProjects(string zipPath, string projectsPath)
        {
            // Takes array snapshots of the current projects and input types before extraction
            // starts.
            var existingProjects = Projects.ToArray();
            var allInputTypes = InputType.AllInputTypes.ToArray();

            return ImportProjects(zipPath, projectsPath,  existingProjects, allInputTypes);
        }

        private List<ManagedProject> ImportProjects(string zipPath, string projectsPath, ManagedProjectTO[] existingProjects, InputType[] allInputTypes)
        {
            List<ManagedProject> importedProjects = new List<ManagedProject>();
            List<string> names = new List<string>();

            string destinationProjectPath;
  
            // An empty name means nothing was extracted, so the returned list stays empty.
            var projectName = ExtractProject(zipPath, projectsPath, existingProjects, out destinationProjectPath);

            if (!string.IsNullOrEmpty(projectName))
            {
                // IsImporting is raised only for the duration of the Load call.
                ZoneCollection.IsImporting = true;
                Project projectToImport = ProjectCollection.Instance.Load(System.IO.Path.Combine(destinationProjectPath, "project.ipsx"), true, true);
                ZoneCollection.IsImporting = false;
                if (projectToImport != null)
                {
                    // The project takes the folder name, which may carry a numeric suffix, so it
                    // doesn't clash with an existing project.
                    projectToImport.Properties.Name = projectName;
                    projectToImport.Save(null, null, true);
                    var importedProject = ManagedProjectServiceFacade.ExportToService(projectToImport, null);
                    ManagedProjectServiceFacade.Log(Babl.GetString("Imported"), importedProject, null);
                    importedProjects.Add(importedProject);
                    names.Add(projectToImport.DisplayName);
                }
            }

            if (DeletingCallback != null)
                names.ForEach(DeletingCallback);

            return importedProjects;
        }

        /// <summary>
        /// Splits each entry name at its first '/' into a top-level folder and the rest, and skips
        /// entries with no '/'. Returns the final name of the last top-level folder. It returns
        /// empty if either path is empty or no file was extracted.
        /// </summary>
        public string ExtractProject(string zipPath, string projectsPath, ManagedProjectTO[] existingProjects,
            out string destinationProjectPath)
        {
            destinationProjectPath = string.Empty;
            if (string.IsNullOrEmpty(zipPath) || string.IsNullOrEmpty(projectsPath))
                return string.Empty;

            var zip = ZipStorer.Open(zipPath, System.IO.FileAccess.Read);
            try
            {

            var last = String.Empty;
            var destinationProjectName = string.Empty;

            var found = false;
            foreach (var entry in zip.ReadCentralDir())
            {
                var fileName = entry.FilenameInZip.Split(new char[] { '/' }, 2);
                if (fileName.Length != 2)
                    continue;
                var root = fileName[0];
                if (!IsInsideFolder(System.IO.Path.Combine(projectsPath, root), projectsPath))
                    continue;
                if (root != last)
                {
                    last = root;
                    destinationProjectName = root;
                    destinationProjectPath = System.IO.Path.Combine(projectsPath, destinationProjectName);
                    int nthProject = 1;
                    // Appends 1, 2 and so on until a name is free. If Invoices is already a
                    // project name or a directory, Invoices1 is tried, then Invoices2, until
                    // neither matches. Project names are compared case-sensitively.
                    while ((existingProjects != null && existingProjects.Any(p => string.Equals(p.Name, destinationProjectName))) ||
                                System.IO.Directory.Exists(destinationProjectPath))
                    {
                        destinationProjectName = root + nthProject;
                        destinationProjectPath = System.IO.Path.Combine(projectsPath, destinationProjectName);
                        nthProject++;
                    }
                    System.IO.Directory.CreateDirectory(destinationProjectPath);
                }
                var targetPath = System.IO.Path.Combine(destinationProjectPath, fileName[1]);
                // Skips entries whose resolved path falls outside the project folder, such as
                // names with ".." segments.
                if (!IsInsideFolder(targetPath, destinationProjectPath))
                    continue;
                // found becomes true once any single extraction succeeds.
                found |= zip.ExtractFile(entry, targetPath);
            }

            if (!found)
                return string.Empty;
            return destinationProjectName;
            }
            finally
            {
                zip.Close();
            }
        }

        /// <summary>
        /// Adds a trailing separator to the folder before the case-insensitive prefix test, so
        /// C:\P\AB does not count as inside C:\P\A.
        /// </summary>
        private static bool IsInsideFolder(string path, string folder)
        {
            var fullFolder = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            var fullPath = Path.GetFullPath(path);
            return fullPath.StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase);
        }

    }
}
