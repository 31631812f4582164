/*
 * Keeps each add-in in two places: as an entry in the inherited m_AddInList, and as a folder under
 * m_AddInDirectory. Entries are keyed by the add-in type's name joined directly to the add-in
 * name. The public methods change the list and call the private Disk_ helpers. These helpers
 * unpack a zipped template through the scratch folder _TmpAddInCopy_, move and rename the
 * solution, project folder and project file, and delete folders recursively. Creating an add-in
 * checks a VB designer file and retries if the check fails. UpdateExternalFileInfo uses EnvDTE
 * automation to record the files the built add-in needs, then saves the list with the inherited
 * Store.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;
using EnvDTE;
using VSLangProj;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// This class handles the data storage of the addins on disk
    /// </summary>
    [ComVisible(false)]
    public class StorageManager : global::Zendelor.AddIn.AddInManager.StorageManagerSimple
    {
        public StorageManager()
            : base()
        {
            
        }

        /// <summary>
        /// Delete an addin
        /// </summary>
        public void RemoveAddIn(EAddInType AddInType, string AddInName)
        {
            // The key is the type name followed by the name, so type Export and name Foo give
            // ExportFoo. The disk step deletes the folder only if it exists, so a folder that is
            // already gone raises no error there.
            m_AddInList.Remove(AddInType.ToString() + AddInName);
            Disk_DeleteAddIn(AddInType, AddInName);
        }
        /// <summary>
        /// Works like the overload above, but takes the type and name from the entry itself.
        /// </summary>
        public void RemoveAddIn(global::Zendelor.AddIn.AddInManager.AddInEntry AddIn)
        {
            m_AddInList.Remove(AddIn.AddInType.ToString() + AddIn.Name);
            Disk_DeleteAddIn(AddIn.AddInType, AddIn.Name);
        }

        /// <summary>
        /// Rename an addin
        /// </summary>
        public void RenameAddIn(EAddInType AddInType, string OldName, string NewName)
        {
            // The lookup by the old key comes first, so an unknown name fails here, before
            // anything on disk is moved.
            AddInEntry myAddIn = m_AddInList[AddInType.ToString() + OldName];
            
            // The disk rename runs before the list changes, so if moving or editing files throws,
            // the entry keeps its old name and key. The entry is removed and added again because
            // the name is part of its key.
            Disk_RenameAddIn(myAddIn.AddInType, myAddIn.Name, NewName);
            m_AddInList.Remove(AddInType.ToString() + OldName);
            myAddIn.Name = NewName;
            m_AddInList.Add(AddInType.ToString() + NewName, myAddIn);
        }
        public void RenameAddIn(global::Zendelor.AddIn.AddInManager.AddInEntry AddIn, string NewName)
        {
            // Uses the same order as the overload above: the disk rename first, then the key is
            // rebuilt from the entry's type and the new name.
            Disk_RenameAddIn(AddIn.AddInType, AddIn.Name, NewName);
            m_AddInList.Remove(AddIn.AddInType.ToString() + AddIn.Name);
            AddIn.Name = NewName;
            m_AddInList.Add(AddIn.AddInType.ToString() + NewName, AddIn);
        }


        /// <summary>
        /// Reset the addin by simply deleting and recreating it
        /// </summary>
        public void ResetAddIn(AddInEntry AddIn, EAddInLanguage Language)
        {
            // Only the folder is replaced from the template chosen by Language. The entry in the
            // list, with its roles, is left unchanged.
            Disk_DeleteAddIn(AddIn.AddInType, AddIn.Name);
            Disk_CreateAddIn(AddIn.AddInType, Language, AddIn.Name);
        }


        /// <summary>
        /// Create an addin entry in memory and store it
        /// </summary>
        public AddInEntry CreateAddIn(EAddInType AddInType, EAddInLanguage Language, string AddInName)
        {
            // The duplicate check uses the same type-plus-name key, so a name can exist once for
            // each add-in type.
            if (m_AddInList.ContainsKey(AddInType.ToString() + AddInName))
            {
                throw new System.Exception("Can't create addin. An addin with name " + AddInName + " (Type: " + AddInType.ToString() + ") already exists");
            }
            AddInEntry curAddIn = new AddInEntry(AddInType, AddInName);
            // The entry is added to the list before the folder is created from the template. The
            // list is not saved to disk in this method.
            m_AddInList.Add(AddInType.ToString() + AddInName, curAddIn);
            Disk_CreateAddIn(AddInType, Language, AddInName);
            return curAddIn;
        }

        /// <summary>
        /// Add a role to an addin (not applicable to datascript addins)
        /// </summary>
        public void AddRoleToAddIn(EAddInType AddInType, string AddInName, string RoleName)
        {
            // DataScript is rejected before the lookup, so this type fails even for an add-in that
            // does not exist.
            if (AddInType == EAddInType.DataScript)
            {
                throw new System.Exception("Roles can't be added to the DataScript addin");
            }
            if (!m_AddInList.ContainsKey(AddInType.ToString() + AddInName))
            {
                throw new System.Exception("Addin with name " + AddInName + " (Type: " + AddInType.ToString() + ") not found");
            }
            AddInEntry curAddIn = m_AddInList[AddInType.ToString() + AddInName];
            // Only the in-memory entry changes here; nothing is written to disk.
            curAddIn.AddRole(RoleName);
        }


        #region Operations on data-storage level

        /// <summary>
        /// Will create an addin folder on the disk according to the template, retrying if the check fails
        /// </summary>
        private void Disk_CreateAddIn(EAddInType AddInType, EAddInLanguage Language, string AddInName)
        {
            // i takes the values 1 and 2. That gives two attempts, each of which deletes the
            // half-made folder when the check fails. A third attempt follows whose result is not
            // checked, so its folder stays in place whatever CheckFile finds.
            for (int i = 1; i < 3; i++)
            {
                if (Disk_TryCreateAddIn(AddInType, Language, AddInName)) return;
                Disk_DeleteAddIn(AddInType, AddInName);
            }
            Disk_TryCreateAddIn(AddInType, Language, AddInName);
        }

        /// <summary>
        /// Will create an addin folder on the disk according to the template
        /// </summary>
        private bool Disk_TryCreateAddIn(EAddInType AddInType, EAddInLanguage Language, string AddInName)
        {
            //Build some strings...
            if (!System.IO.Directory.Exists(m_AddInTemplateDirectory))
                throw new System.IO.DirectoryNotFoundException("The AddIn template directory \"" + m_AddInTemplateDirectory + "\" is missing");
            // A missing template folder or zip file throws before anything is created or deleted.
            string ZipFileName = Utils.GetAddInTemplatePath(m_AddInTemplateDirectory, Language, AddInType);
            if (!System.IO.File.Exists(ZipFileName))
                throw new System.IO.FileNotFoundException("The AddIn template file \"" + ZipFileName + "\" is missing");
            if (!System.IO.Directory.Exists(m_AddInDirectory))
                System.IO.Directory.CreateDirectory(m_AddInDirectory);
            // The scratch folder is wiped and recreated on every attempt, so leftovers from an
            // earlier run cannot mix with the unpacked template.
            string TempDirectory = System.IO.Path.Combine(m_AddInDirectory, "_TmpAddInCopy_");
            if (System.IO.Directory.Exists(TempDirectory))
                System.IO.Directory.Delete(TempDirectory, true);
            System.IO.Directory.CreateDirectory(TempDirectory);

            //unzip template file
            Utils.UnZipArchive(ZipFileName, TempDirectory, 10000);

            //and rename all files...
            string OldPath = System.IO.Path.Combine(TempDirectory, Utils.GetNameForAddInType(AddInType));
            // OldPath points at the unpacked folder, which is named after the add-in type. Both
            // paths contain a directory separator, so Disk_RenameAddIn treats them as full paths
            // and takes the last segment of each as the old and new names.
            string NewPath = Utils.GetAddInSourcePath(m_AddInDirectory, AddInType, AddInName);
            Disk_RenameAddIn(AddInType, OldPath, NewPath);
            // Only the unpacked subfolder was moved out, so the scratch folder itself still exists
            // and is removed here.
            System.IO.Directory.Delete(TempDirectory, true);

            //check file to verify it is correct
            return CheckFile(NewPath, AddInName, Language, AddInType);
        }
        /// <summary>
        /// Returns an empty string for a missing file. The Contains checks in CheckFile then fail,
        /// so a missing designer file counts as a failed creation.
        /// </summary>
        private static string ReadFile(string sFilename)
        {
            string strContent = "";
            if (System.IO.File.Exists(sFilename))
            {
                StreamReader objReader = new StreamReader(sFilename);
                strContent = objReader.ReadToEnd();
                objReader.Close();
            }
            return strContent;
        }
        private bool CheckFile(string newName, string AddInName, EAddInLanguage Language, EAddInType AddInType)
        {
            // Only VB templates are checked. The designer file for the matching type must import
            // Zendelor.AddIn and inherit from a class in it. Any other language, or a type none of
            // the branches names, passes unchecked.
            if (Language == EAddInLanguage.VB)
            {
                if (AddInType == EAddInType.Export)
                {
                    // The path is the add-in folder, then a project subfolder named after the
                    // add-in, then the designer file; for Foo that is
                    // folder\Foo\ExportApp.designer.vb.
                    string CodeContent = ReadFile(System.IO.Path.Combine(newName, AddInName + "\\ExportApp.designer.vb"));
                    return CodeContent.Contains("Imports Zendelor.AddIn") && CodeContent.Contains("Inherits Zendelor.AddIn.");
                }
                if (AddInType == EAddInType.Import)
                {
                    string CodeContent = ReadFile(System.IO.Path.Combine(newName, AddInName + "\\ImportApp.designer.vb"));
                    return CodeContent.Contains("Imports Zendelor.AddIn") && CodeContent.Contains("Inherits Zendelor.AddIn.");
                }
                if (AddInType == EAddInType.Verify)
                {
                    string CodeContent = ReadFile(System.IO.Path.Combine(newName, AddInName + "\\VerifyApp.designer.vb"));
                    return CodeContent.Contains("Imports Zendelor.AddIn") && CodeContent.Contains("Inherits Zendelor.AddIn.");
                }
                if (AddInType == EAddInType.DataScript)
                {
                    string CodeContent = ReadFile(System.IO.Path.Combine(newName, AddInName + "\\DataScriptApp.designer.vb"));
                    return CodeContent.Contains("Imports Zendelor.AddIn") && CodeContent.Contains("Inherits Zendelor.AddIn.");
                }
            }
            return true;
        }


        /// <summary>
        /// Will rename all files and text contents in an addin entry
        /// </summary>
        private void Disk_RenameAddIn(EAddInType AddInType, string OldName, string NewName)
        {
            string OldPath;
            string NewPath;
            string OldNameNoPath;
            string NewNameNoPath;
            // An argument with a directory separator is taken as a full path, and its last segment
            // without extension becomes the name: C:\AddIns\Foo gives Foo, but My.AddIn would give
            // My. A plain name is turned into the source path for that type.
            if (OldName.Contains(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                OldPath = OldName;
                OldNameNoPath = System.IO.Path.GetFileNameWithoutExtension(OldName);
            }
            else
            {
                OldPath = Utils.GetAddInSourcePath(m_AddInDirectory, AddInType, OldName);
                OldNameNoPath = OldName;
            }
            if (NewName.Contains(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                NewPath = NewName;
                NewNameNoPath = System.IO.Path.GetFileNameWithoutExtension(NewName);
            }
            else
            {
                NewPath = Utils.GetAddInSourcePath(m_AddInDirectory, AddInType, NewName);
                NewNameNoPath = NewName;
            }
            
            //create directory of path
            if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(NewPath)))
            {
                // Directory.Move needs the target's parent folder to exist.
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(NewPath));
            }
            //rename directory
            System.IO.Directory.Move(OldPath, NewPath);
            //rename files
            string OldPath2 = System.IO.Path.Combine(NewPath, OldNameNoPath);
            // Inside the moved folder, the solution file and the project folder carry the add-in
            // name, so these paths are folder\Old and folder\New. When both names are equal,
            // nothing inside is renamed.
            string NewPath2 = System.IO.Path.Combine(NewPath, NewNameNoPath);
            if (OldPath2.CompareTo(NewPath2) != 0)
            {
                // The .sln file must exist and is moved; the .suo file is moved only if it is
                // present.
                System.IO.File.Move(OldPath2 + ".sln", NewPath2 + ".sln");
                if (System.IO.File.Exists(OldPath2 + ".suo")) {
                    System.IO.File.Move(OldPath2 + ".suo", NewPath2 + ".suo");
                }
                //change the contents of the sln file
                string sln = System.IO.File.ReadAllText(NewPath2 + ".sln");
                // Only the first Project line of the solution is rewritten. The search skips past
                // the }") that ends the project type GUID and lands iStart on the quote that opens
                // the project name in = "Old". iStop lands on the quote that closes it.
                int iStart = sln.IndexOf("Project(\"{");
                iStart = sln.IndexOf("}\")", iStart + 10);
                iStart = sln.IndexOf("\"", iStart + 3);
                int iStop = sln.IndexOf("\"", iStart + 1);
                sln = sln.Substring(0, iStart + 1) + NewNameNoPath + sln.Substring(iStop);
                // The first search finds the closing quote of the name just written. The second
                // finds the opening quote of the project path, for example "Old\Old.vbproj".
                iStart = sln.IndexOf("\"", iStart + 1);
                iStart = sln.IndexOf("\"", iStart + 1);
                iStop = sln.IndexOf("\"", iStart + 1);
                // The path becomes New\New. Substring(iStop - 7) keeps the last seven characters
                // before the closing quote, which is the .vbproj or .csproj extension, so
                // Old\Old.vbproj becomes New\New.vbproj.
                sln = sln.Substring(0, iStart + 1) + NewNameNoPath + "\\" + NewNameNoPath + sln.Substring(iStop - 7);
                System.IO.File.WriteAllText(NewPath2 + ".sln", sln, Encoding.UTF8);
                //move the folder with the project's name
                System.IO.Directory.Move(OldPath2, NewPath2);
                //delete bin and obj folders if they exist
                if (System.IO.Directory.Exists(System.IO.Path.Combine(NewPath2, "bin")))
                    System.IO.Directory.Delete(System.IO.Path.Combine(NewPath2, "bin"), true);
                // Like bin above, obj holds output built under the old name and is deleted after
                // the folder move.
                if (System.IO.Directory.Exists(System.IO.Path.Combine(NewPath2, "obj")))
                    System.IO.Directory.Delete(System.IO.Path.Combine(NewPath2, "obj"), true);

                //give new paths for the project file
                OldPath2 = System.IO.Path.Combine(NewPath2, OldNameNoPath);
                // The project file sits one level deeper, inside the renamed project folder, so it
                // moves from folder\New\Old.csproj to folder\New\New.csproj.
                NewPath2 = System.IO.Path.Combine(NewPath2, NewNameNoPath);

                // A .csproj is tried before a .vbproj. If neither exists, the solution and project
                // folder are already renamed when the exception is thrown.
                if (System.IO.File.Exists(OldPath2 + ".csproj"))
                {
                    //rename cs.proj
                    System.IO.File.Move(OldPath2 + ".csproj", NewPath2 + ".csproj");
                    //change the contents of the cs.proj file
                    sln = System.IO.File.ReadAllText(NewPath2 + ".csproj");
                    // 14 is the length of <AssemblyName>, so iStart is the first character of the
                    // value. The value is replaced by X4D, the new name and AddIn, so New gives
                    // X4DNewAddIn.
                    iStart = sln.IndexOf("<AssemblyName>") + 14;
                    iStop = sln.IndexOf("</AssemblyName>", iStart + 1);
                    sln = sln.Substring(0, iStart) + "X4D" + NewNameNoPath + "AddIn" + sln.Substring(iStop);
                    System.IO.File.WriteAllText(NewPath2 + ".csproj", sln, Encoding.UTF8);
                }
                else if (System.IO.File.Exists(OldPath2 + ".vbproj"))
                {
                    //rename vb.proj
                    System.IO.File.Move(OldPath2 + ".vbproj", NewPath2 + ".vbproj");
                    //change the contents of the vb.proj file
                    sln = System.IO.File.ReadAllText(NewPath2 + ".vbproj");
                    // Rewrites the assembly name the same way as for .csproj.
                    iStart = sln.IndexOf("<AssemblyName>") + 14;
                    iStop = sln.IndexOf("</AssemblyName>", iStart + 1);
                    sln = sln.Substring(0, iStart) + "X4D" + NewNameNoPath + "AddIn" + sln.Substring(iStop);
                    System.IO.File.WriteAllText(NewPath2 + ".vbproj", sln, Encoding.UTF8);
                }
                else
                {
                    throw new Exception("Project file " + OldPath2 + ".vbproj not found");
                }
            }
        }


        /// <summary>
        /// Will delete all files belonging to an addin
        /// </summary>
        private void Disk_DeleteAddIn(EAddInType AddInType, string AddInName)
        {
            string Path;
            // Uses the same full-path-or-name rule as Disk_RenameAddIn. A folder that does not
            // exist is ignored.
            if (AddInName.Contains(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                Path = AddInName;
            }
            else
            {
                Path = Utils.GetAddInSourcePath(m_AddInDirectory, AddInType, AddInName);
            }
            if (System.IO.Directory.Exists(Path))
            {
                System.IO.Directory.Delete(Path, true);
            }
        }

        /// <summary>
        /// Will copy all files from an existing addin folder to a different one
        /// </summary>
        private void Disk_CopyAddIn(EAddInType AddInType, string SourceName, string TargetName)
        {
            string SourcePath;
            if (SourceName.Contains(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                SourcePath = SourceName;
            }
            else
            {
                SourcePath = Utils.GetAddInSourcePath(m_AddInDirectory, AddInType, SourceName);
            }
            // Uses the same scratch folder name as Disk_TryCreateAddIn and deletes any existing
            // copy before copying into it.
            string TempDirectory = System.IO.Path.Combine(m_AddInDirectory, "_TmpAddInCopy_");

            if (System.IO.Directory.Exists(TempDirectory))
                System.IO.Directory.Delete(TempDirectory, true);
            Utils.CopyDirectory(new DirectoryInfo(SourcePath), new DirectoryInfo(TempDirectory), true);

            // TempDirectory is a full path, so Disk_RenameAddIn takes its last segment as the old
            // name.
            Disk_RenameAddIn(AddInType, TempDirectory, TargetName);
            System.IO.Directory.Delete(TempDirectory, true);
        }

        #endregion


        #region VSTA-Interop for getting file info

        /// <summary>
        /// This function will read out the external files that the project references
        /// </summary>
        internal void UpdateExternalFileInfo(EAddInType AddInType, string AddInName, EnvDTE.DTE IDE)
        {
            // EnsureCID runs first. The entry is then looked up by its type-plus-name key before
            // any IDE call.
            EnsureCID();
            AddInEntry myAddIn = m_AddInList[AddInType.ToString() + AddInName];

            Utils.RetryActionDelegate openAddInProjectDelegate = null;
            DTE curDTE;
            // With no IDE passed in, a VSTA IDE is obtained and the add-in's solution is opened in
            // it. A passed IDE is used with whatever solution it already has open, because Item(1)
            // below reads that solution's first project.
            if (IDE == null)
            {
                //This will try to get a new VSTA DTE object
                curDTE = DTEUtils.GetVSTAIDE();
                if (openAddInProjectDelegate == null)
                {
                    openAddInProjectDelegate = delegate ()
                    {
                        curDTE.Solution.Open(Utils.GetAddInSourceSolutionPath(m_AddInDirectory, AddInType, AddInName));
                    };
                }
                // Every IDE call goes through CallIDEWithRetryLogic. The delegates return nothing,
                // so results come back through captured local variables.
                Utils.CallIDEWithRetryLogic(openAddInProjectDelegate);
            }
            else
            {
                //instead we could also pass the "old" DTE object
                curDTE = IDE;
            }
            Logging.LogMessage(Logging.ELogLevel.Debug2, "Updating external references");
            // The extra-file list is cleared and rebuilt from scratch, so files that are no longer
            // referenced drop out.
            myAddIn.ClearExtraFiles();
            VSLangProj.VSProject curProject = null;
            Utils.CallIDEWithRetryLogic(delegate()
            {
                // Automation collections start at 1, so Item(1) is the solution's first project.
                curProject = (VSLangProj.VSProject)curDTE.Solution.Projects.Item(1).Object;
            });
            VSLangProj.References curReferences = null;
            Utils.CallIDEWithRetryLogic(delegate()
            {
                curReferences = curProject.References;
            });
            foreach (Reference curReference in curReferences)
            {
                bool curRefCopyLocal = false;
                Utils.CallIDEWithRetryLogic(delegate()
                {
                    curRefCopyLocal = curReference.CopyLocal;
                });
                // Only references copied to the output are recorded, by file name alone:
                // C:\libs\Tools.dll is stored as Tools.dll.
                if (curRefCopyLocal)
                {
                    string curRefPath = "";
                    Utils.CallIDEWithRetryLogic(delegate()
                    {
                        curRefPath = curReference.Path;
                    });
                    Logging.LogMessage(Logging.ELogLevel.Debug2, "Add external reference: " + Path.GetFileName(curRefPath));
                    myAddIn.AddExtraFile(Path.GetFileName(curRefPath));
                }
            }
            EnvDTE.ProjectItems curItems = null;
            Utils.CallIDEWithRetryLogic(delegate()
            {
                curItems = curProject.Project.ProjectItems;
            });
            // The project items start with an empty relative path. Store then saves the updated
            // list.
            AddProjectItemsToExternalFileInfoRecursive(myAddIn, curItems, "");
            Store();
        }

        /// <summary>
        /// Helper function for "UpdateExternalFileInfo"
        /// </summary>
        private void AddProjectItemsToExternalFileInfoRecursive(AddInEntry AddIn, EnvDTE.ProjectItems Items, string path)
        {
            foreach (EnvDTE.ProjectItem curItem in Items)
            {
                // Relative paths are joined with a backslash: a root item Data gives Data, and its
                // child file.txt gives Data\file.txt.
                String curPath = path;
                if (!String.IsNullOrEmpty(curPath)) curPath = curPath + "\\";

                string curItemName = "";
                Utils.CallIDEWithRetryLogic(delegate()
                {
                    curItemName = curItem.Name;
                });
                Logging.LogMessage(Logging.ELogLevel.Debug3, "Project item: " + curPath + curItemName);
                // Every property is logged at Debug3, and a value that cannot be read is logged as
                // empty.
                foreach (EnvDTE.Property curProp in curItem.Properties)
                {
                    string ss = "";
                    try
                    {
                        ss = curProp.Value.ToString();
                    }
                    catch (Exception)
                    {
                        //do nothing
                    }
                    Logging.LogMessage(Logging.ELogLevel.Debug3, "  Property " + curPath + curProp.Name + ": " + ss);
                    if (curProp.Name == "CopyToOutputDirectory")
                    {
                        // A value that cannot be read counts as 0, so the item is not added. Any
                        // other value adds the item's relative path.
                        string copyToOutput = "0";
                        try
                        {
                            copyToOutput = curProp.Value.ToString();
                        }
                        catch (Exception)
                        {
                            //do nothing
                        }
                        if (copyToOutput != "0")
                        {
                            //Copy to output, add file
                            AddIn.AddExtraFile(curPath + curItemName);
                        }
                    }
                }

                // Recurses into every item's children with the item's own relative path as the
                // prefix, so files inside folders are found too.
                AddProjectItemsToExternalFileInfoRecursive(AddIn, curItem.ProjectItems, curPath + curItemName);
            }
        }
        #endregion
    }
}
