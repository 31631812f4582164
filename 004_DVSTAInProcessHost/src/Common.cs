/*
 * Finds and generates handler classes and add-in application classes in the add-in project, using
 * the Visual Studio EnvDTE code model. Handler lookup walks the project items recursively, from
 * folders to files to top-level namespaces and classes. It picks a class by its X4DHandler
 * attribute, whose value holds a handler-type string and a quoted element name.
 * GetHandlerClassInCode can also create a missing handler class. It names the class from the
 * element name plus a type suffix and writes the same attribute text that the lookup later parses.
 * Add-in classes are matched by their base class full name. All project and DTE access goes
 * through DataSingleton.Host, so Host must be assigned before any of these helpers run.
 */
using System;
using System.Collections.Generic;
using EnvDTE;
using Microsoft.VisualStudio.CommandBars;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Zendelor.AddIn;
using AddInManager = Zendelor.AddIn.AddInManager;

namespace DVSTAInProcessHost
{
    internal static class Utils
    {
        /// <summary>
        /// Gives the suffix appended to generated handler class names, so Field yields
        /// "FieldHandler" and an element "Total" becomes "TotalFieldHandler". Any value outside
        /// these five cases throws.
        /// </summary>
        public static string GetHandlerClassName(EDataHandlerType HandlerType)
        {
            switch (HandlerType)
            {
                case EDataHandlerType.Document:
                    return "DocumentHandler";
                case EDataHandlerType.DocumentTemplate:
                    return "DocumentTemplateHandler";
                case EDataHandlerType.Field:
                    return "FieldHandler";
                case EDataHandlerType.Page:
                    return "PageHandler";
                case EDataHandlerType.SuperDoc:
                    return "SuperDocHandler";
            }
            throw new Exception("Unknown handler type");
        }

        /// <summary>
        /// Gives the qualified enum text written into the X4DHandler attribute. It must stay in
        /// step with the enum names, because lookup parses the part after the last dot as an
        /// enum name.
        /// </summary>
        public static string GetHandlerTypeString(EDataHandlerType HandlerType)
        {
            switch (HandlerType)
            {
                case EDataHandlerType.Document:
                    return "EDataHandlerType.Document";
                case EDataHandlerType.DocumentTemplate:
                    return "EDataHandlerType.DocumentTemplate";
                case EDataHandlerType.Field:
                    return "EDataHandlerType.Field";
                case EDataHandlerType.Page:
                    return "EDataHandlerType.Page";
                case EDataHandlerType.SuperDoc:
                    return "EDataHandlerType.SuperDoc";
            }
            throw new Exception("Unknown handler type");
        }

        /// <summary>
        /// Keeps ASCII letters and underscores anywhere and keeps digits only when they are not at
        /// index 0; every other character is removed. A removal does not advance i, so the next
        /// character slides into the same slot and is checked again. A digit that becomes first
        /// after earlier removals is therefore dropped too. Example: "3-D Page 1" loses '3', '-'
        /// and both spaces and becomes "DPage1". Non-ASCII letters are removed. An empty input
        /// returns empty.
        /// </summary>
        public static string GetAllowedClassName(string Name)
        {
            string AllowedClassName = Name;

            int i = 0;
            while (i < AllowedClassName.Length)
            {
                if ((AllowedClassName[i] >= 'a' && AllowedClassName[i] <= 'z') ||
                    (AllowedClassName[i] >= 'A' && AllowedClassName[i] <= 'Z') ||
                    (i > 0 && AllowedClassName[i] >= '0' && AllowedClassName[i] <= '9') ||
                    (AllowedClassName[i] == '_'))
                {
                    i++;
                }
                else
                {
                    AllowedClassName = AllowedClassName.Remove(i, 1);
                }
            }

            return AllowedClassName;
        }

        /// <summary>
        /// Any exception from the lookup, such as a name that is not in the collection, becomes
        /// null, so callers test for the file with a null check.
        /// </summary>
        private static ProjectItem FindProjectItem(Project curProject, string ItemName)
        {
            try
            {
                return curProject.ProjectItems.Item(ItemName);
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Searches the top-level project items in order and returns the first item that yields a
        /// match. When nothing matches and CreateIfMissing is set, the target file is chosen in
        /// this order: DataScriptApp.cs, then DataScriptApp.vb, then the active code window. The
        /// class is added there with its base and X4DHandler attribute. It returns null when
        /// nothing matches and creation is off, and also after any of the error message boxes.
        /// </summary>
        public static CodeClassLocation GetHandlerClassInCode(EDataHandlerType HandlerType, string ElemName, Type BaseHandlerType, bool CreateIfMissing)
        {

            // DTEObject is only needed for the active-document fallback below.
            DTE DTEObject = DataSingleton.Host.m_HostAdapter.DTE;

            // try to find missing handler class first
            CodeClassLocation codeClassLoc = null;
            foreach (ProjectItem curProjectItem in DataSingleton.Host.m_HostAdapter.Project.ProjectItems)
            {
                codeClassLoc = FindHandlerClassInProjectItem(curProjectItem,
                                                            HandlerType,
                                                            ElemName,
                                                            BaseHandlerType);

                if (codeClassLoc != null)
                    break;
            }

            if (codeClassLoc != null)
            {
                return codeClassLoc;
            }
            else
            {
                if (CreateIfMissing)
                {
                    // handler class not found in project -> create it..

                    ProjectItem projItem = null;
                    CodeNamespace projNameSpace = null;
                    FileCodeModel projFileCodeModel = null;
                    CodeClass MissingCodeClass = null;

                    string handlerClassName = "";

                    // The code model language is compared against the C# and VB constants; any
                    // other language skips both file lookups and goes to the active-window
                    // fallback.
                    string sProjectKind = DataSingleton.Host.m_HostAdapter.Project.CodeModel.Language;
                    if (sProjectKind == CodeModelLanguageConstants.vsCMLanguageCSharp)
                    {
                        projItem = FindProjectItem(DataSingleton.Host.m_HostAdapter.Project, "DataScriptApp.cs");

                        if (projItem != null)
                        {
                            projFileCodeModel = projItem.FileCodeModel;

                            // Only the first top-level namespace in DataScriptApp.cs receives the
                            // new class. If the file declares none, projNameSpace stays null and
                            // the class is added at file level instead.
                            foreach (CodeElement CurCodeElement in projFileCodeModel.CodeElements)
                            {
                                if (CurCodeElement.Kind == vsCMElement.vsCMElementNamespace)
                                {
                                    projNameSpace = (CodeNamespace)CurCodeElement;
                                    break;
                                }
                            }
                        }
                    }
                    else if (sProjectKind == CodeModelLanguageConstants.vsCMLanguageVB)
                    {
                        // For VB no namespace is searched, so the class is always added at file
                        // level of DataScriptApp.vb.
                        projItem = FindProjectItem(DataSingleton.Host.m_HostAdapter.Project, "DataScriptApp.vb");

                        if (projItem != null)
                            projFileCodeModel = projItem.FileCodeModel;
                    }

                    // Reached when the DataScriptApp file is missing or the language is neither C#
                    // nor VB. The active document must exist, belong to the add-in project and
                    // have a code model, checked in that order.
                    if (projItem == null)
                    {
                        // find opened code editor

                        if (DTEObject.ActiveDocument == null)
                        {

                            MessageBox.Show("Error: No code window open to insert handler code!");
                            return null;
                        }

                        else if (DTEObject.ActiveDocument.ProjectItem.ContainingProject != DataSingleton.Host.m_HostAdapter.Project)
                        {

                            MessageBox.Show("Error: Active window does not belong to the addin project!");
                            return null;
                        }

                        else if (DTEObject.ActiveDocument.ProjectItem.FileCodeModel == null)
                        {

                            MessageBox.Show("Error: Active window is no code window!");
                            return null;
                        }
                        else
                        {

                            projItem = DTEObject.ActiveDocument.ProjectItem;
                            projFileCodeModel = projItem.FileCodeModel;
                        }
                    }

                    if (projItem != null)
                    {
                        // An empty or null element name gives a class named "Global" plus the
                        // suffix, for example GlobalPageHandler. The attribute still records the
                        // empty name, so a later lookup with an empty ElemName finds this class.
                        if (string.IsNullOrEmpty(ElemName))
                        {

                            handlerClassName = "Global";
                        }
                        else
                        {

                            // Example: "Invoice No." becomes "InvoiceNo", then
                            // "InvoiceNoFieldHandler" after the suffix is added. A name with
                            // nothing usable left, such as "123", triggers the warning and the
                            // fallback name.
                            handlerClassName = GetAllowedClassName(ElemName);
                            if (string.IsNullOrEmpty(handlerClassName))
                            {
                                MessageBox.Show("Warning: Can't create a valid class name from " + ElemName + "! The new created class will be named InvalidClassName" + GetHandlerClassName(HandlerType));

                                handlerClassName = "InvalidClassName";
                            }
                        }

                        handlerClassName += GetHandlerClassName(HandlerType);

                        if (projNameSpace != null)
                        {

                            // Position 0 places the new class at the start of the namespace or
                            // file.
                            MissingCodeClass = projNameSpace.AddClass(handlerClassName, 0, null, null, vsCMAccess.vsCMAccessPublic);
                        }
                        else
                        {

                            MissingCodeClass = projFileCodeModel.AddClass(handlerClassName, 0, null, null, vsCMAccess.vsCMAccessPublic);
                        }

                        // The base is added by the runtime type's full name; -1 appends it after
                        // any existing bases.
                        MissingCodeClass.AddBase(BaseHandlerType.FullName, -1);

                        // The attribute stores the original ElemName, not the sanitized class
                        // name, because FindHandlerClassInCodeElement compares against the element
                        // name. The written value looks like EDataHandlerType.Field, "Invoice
                        // No.".
                        MissingCodeClass.AddAttribute("X4DHandler",
                                            GetHandlerTypeString(HandlerType) + ", \"" + ElemName + "\"", 0);

                        return new CodeClassLocation(projItem, MissingCodeClass);

                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Recurses depth first through physical and virtual folders and stops at the first child
        /// that returns a match. For other items it reads FileCodeModel, which is null for non-code
        /// files, so those are skipped. Inside a file it checks the direct children of top-level
        /// namespaces and the top-level elements outside namespaces. Nested namespaces and nested
        /// classes are not searched.
        /// </summary>
        private static CodeClassLocation FindHandlerClassInProjectItem(ProjectItem curProjectItem,
                                                                        EDataHandlerType HandlerType,
                                                                        string ElemName,
                                                                        Type BaseHandlerType)
        {
            CodeClassLocation codeClassLoc = null;

            // append folder code elements..
            if (curProjectItem.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder ||
                curProjectItem.Kind == EnvDTE.Constants.vsProjectItemKindVirtualFolder)
            {
                foreach (ProjectItem CurProjectItem in curProjectItem.ProjectItems)
                {
                    codeClassLoc = FindHandlerClassInProjectItem(CurProjectItem,
                                                                    HandlerType,
                                                                    ElemName,
                                                                    BaseHandlerType);

                    if (codeClassLoc != null)
                        break;

                }
            }
            else
            {
                // append file code element
                FileCodeModel curFileCodeModel = curProjectItem.FileCodeModel;
                if (curFileCodeModel != null)
                {
                    foreach (CodeElement curCodeElement in curFileCodeModel.CodeElements)
                    {
                        if (curCodeElement.Kind == vsCMElement.vsCMElementNamespace)
                        {
                            CodeNamespace curNamespace = (CodeNamespace)curCodeElement;
                            foreach (CodeElement TmpCodeElement in curNamespace.Children)
                            {
                                CodeClass matchingCodeClass = FindHandlerClassInCodeElement(TmpCodeElement,
                                                                                            HandlerType,
                                                                                            ElemName,
                                                                                            BaseHandlerType);

                                if (matchingCodeClass != null)
                                {
                                    codeClassLoc = new CodeClassLocation(curProjectItem, matchingCodeClass);
                                    break;
                                }
                            }
                        }
                        else // no namespace used
                        {
                            CodeClass matchingCodeClass = FindHandlerClassInCodeElement(curCodeElement,
                                                                                        HandlerType,
                                                                                        ElemName,
                                                                                        BaseHandlerType);

                            if (matchingCodeClass != null)
                            {
                                codeClassLoc = new CodeClassLocation(curProjectItem, matchingCodeClass);
                                break;
                            }
                        }
                    }
                }
            }

            return codeClassLoc;
        }

        /// <summary>
        /// Only class elements can match. Each X4DHandler attribute value is split on commas. The
        /// last dotted segment of the first part must parse to HandlerType. The second part,
        /// trimmed of spaces and double quotes, must equal ElemName exactly. Example: the value
        /// EDataHandlerType.Page, "Cover" splits into "EDataHandlerType.Page" and " \"Cover\"",
        /// giving Page and "Cover".
        /// </summary>
        private static CodeClass FindHandlerClassInCodeElement(CodeElement curCodeElement,
                                                                EDataHandlerType HandlerType,
                                                                string ElemName,
                                                                Type BaseHandlerType)
        {

            if (curCodeElement.Kind == vsCMElement.vsCMElementClass)
            {
                CodeClass curCodeClass = (CodeClass)curCodeElement;

                foreach (CodeElement TmpCodeElement in curCodeClass.Attributes)
                {
                    CodeAttribute attribInfo = (CodeAttribute)TmpCodeElement;
                    string[] splitAttribStringArray;
                    string[] splitHandlerTypeArray;

                    if (attribInfo.Name == "X4DHandler")
                    {
                        splitAttribStringArray = attribInfo.Value.Split(',');
                        splitHandlerTypeArray = splitAttribStringArray[0].Split('.');
                        // Only the last dotted segment is compared, by its value. "EDataHandlerType.Field" and a
                        // bare "Field" both match HandlerType.Field.
                        if (Enum.TryParse(splitHandlerTypeArray[splitHandlerTypeArray.Length - 1], out EDataHandlerType attribType) && attribType == HandlerType)
                        {
                            if (splitAttribStringArray[1].Trim(new char[] { ' ', '"' }) == ElemName)
                                return curCodeClass;
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Walks the top-level project items like the handler search and returns the first item
        /// that yields a class. A null or empty BaseClassFullName accepts a class that derives from
        /// any of the four application base classes.
        /// </summary>
        public static CodeClassLocation GetAddInClassInCode(string BaseClassFullName)
        {
            CodeClassLocation codeClassLoc = null;
            foreach (ProjectItem curProjectItem in DataSingleton.Host.m_HostAdapter.Project.ProjectItems)
            {
                codeClassLoc = FindAddInClassInProjectItem(curProjectItem, BaseClassFullName);

                if (codeClassLoc != null)
                    break;
            }

            return codeClassLoc;
        }

        /// <summary>
        /// Compares only the bases written on each class, so a class that inherits an application
        /// base through an intermediate class of its own is not found. Classes directly inside
        /// top-level namespaces and classes at file level are both checked, and folders recurse as
        /// in the handler search.
        /// </summary>
        public static CodeClassLocation FindAddInClassInProjectItem(ProjectItem curProjectItem, string BaseClassFullName)
        {
            CodeClassLocation codeClassLoc = null;

            // append folder code elements..
            if (curProjectItem.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder ||
                curProjectItem.Kind == EnvDTE.Constants.vsProjectItemKindVirtualFolder)
            {
                foreach (ProjectItem CurProjectItem in curProjectItem.ProjectItems)
                {
                    codeClassLoc = FindAddInClassInProjectItem(CurProjectItem, BaseClassFullName);

                    if (codeClassLoc != null)
                        break;

                }
            }
            else
            {
                // append file code element
                FileCodeModel curFileCodeModel = curProjectItem.FileCodeModel;
                if (curFileCodeModel != null)
                {
                    foreach (CodeElement curCodeElement in curFileCodeModel.CodeElements)
                    {
                        if (curCodeElement.Kind == vsCMElement.vsCMElementNamespace)
                        {
                            CodeNamespace curNamespace = (CodeNamespace)curCodeElement;
                            foreach (CodeElement TmpCodeElement in curNamespace.Children)
                            {
                                if (TmpCodeElement.Kind == vsCMElement.vsCMElementClass)
                                {
                                    CodeClass cls = (CodeClass)TmpCodeElement;

                                    foreach (CodeElement TmpCodeElement2 in cls.Bases)
                                    {
                                        if (string.IsNullOrEmpty(BaseClassFullName))
                                        {
                                            // With no base name given, any of these four
                                            // application bases qualifies.
                                            if (TmpCodeElement2.FullName == "Zendelor.AddIn.DataScriptApplication" ||
                                                TmpCodeElement2.FullName == "Zendelor.AddIn.ImportApplication" ||
                                                TmpCodeElement2.FullName == "Zendelor.AddIn.ExportApplication" ||
                                                TmpCodeElement2.FullName == "Zendelor.AddIn.VerifyApplication")
                                            {
                                                codeClassLoc = new CodeClassLocation(curProjectItem, cls);
                                                break;
                                            }

                                        }
                                        else
                                        {
                                            if (TmpCodeElement2.FullName == BaseClassFullName)
                                            {
                                                codeClassLoc = new CodeClassLocation(curProjectItem, cls);
                                                break;
                                            }
                                        }
                                    }

                                    if (codeClassLoc != null)
                                        break;
                                }
                            }
                        }
                        else if (curCodeElement.Kind == vsCMElement.vsCMElementClass)
                        {
                            // This branch covers classes declared outside any namespace and uses
                            // the same base matching as the namespace branch above.
                            CodeClass cls = (CodeClass)curCodeElement;

                            foreach (CodeElement TmpCodeElement2 in cls.Bases)
                            {
                                if (string.IsNullOrEmpty(BaseClassFullName))
                                {
                                    if (TmpCodeElement2.FullName == "Zendelor.AddIn.DataScriptApplication" ||
                                        TmpCodeElement2.FullName == "Zendelor.AddIn.ImportApplication" ||
                                        TmpCodeElement2.FullName == "Zendelor.AddIn.ExportApplication" ||
                                        TmpCodeElement2.FullName == "Zendelor.AddIn.VerifyApplication")
                                    {
                                        codeClassLoc = new CodeClassLocation(curProjectItem, cls);
                                        break;
                                    }
                                }
                                else
                                {
                                    if (TmpCodeElement2.FullName == BaseClassFullName)
                                    {
                                        codeClassLoc = new CodeClassLocation(curProjectItem, cls);
                                        break;
                                    }
                                }

                            }
                        }
                    }
                }
            }

            return codeClassLoc;
        }

        /// <summary>
        /// Looks the handler class up without creating it, then reports true if any child of the
        /// class has EventName as its name. Any member kind counts, not only methods. A missing
        /// class gives false.
        /// </summary>
        public static bool DoesHandlerExist(EDataHandlerType HandlerType,
                                            string ElemName,
                                            string EventName,
                                            Type BaseHandlerType)
        {
            DTE DTEObject = DataSingleton.Host.m_HostAdapter.DTE;

            CodeClassLocation codeClassLoc = GetHandlerClassInCode(HandlerType, ElemName, BaseHandlerType, false);
            if (codeClassLoc == null)
                return false;

            foreach (CodeElement curMember in codeClassLoc.CodeClass.Children)
            {
                if (curMember.Name == EventName)
                    return true;
            }

            return false;
        }
        
        /// <summary>
        /// Runs the same member-name check as DoesHandlerExist, but on a class the caller already
        /// holds. A null class gives false.
        /// </summary>
        public static bool DoesHandlerExistInCodeClass(CodeClass codeClass, string EventName)
        {
            _ = DataSingleton.Host.m_HostAdapter.DTE;

            if (codeClass == null)
            {
                return false;
            }
            foreach (CodeElement curMember in codeClass.Children)
            {
                if (curMember.Name == EventName)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Maps a handler kind to the runtime base type that generated classes derive from.
        /// Document and DocumentTemplate share DocumentHandler. For SuperDoc the element name
        /// decides: "Batch" and "Unit" have their own bases, and any other name, including null,
        /// falls to the document variant.
        /// </summary>
        public static Type GetBaseHandlerType(EDataHandlerType HandlerType, string ElemName)
        {
            switch (HandlerType)
            {
                case EDataHandlerType.Document:

                    return typeof(AddInManager.DocumentHandler);

                case EDataHandlerType.DocumentTemplate:

                    return typeof(AddInManager.DocumentHandler);

                case EDataHandlerType.Field:

                    return typeof(AddInManager.FieldHandler);

                case EDataHandlerType.Page:

                    return typeof(AddInManager.PageHandler);

                case EDataHandlerType.SuperDoc:

                    if (ElemName == "Batch")
                    {
                        return typeof(AddInManager.SuperDocBatchHandler);
                    }
                    else if (ElemName == "Unit")
                    {
                        return typeof(AddInManager.SuperDocUnitHandler);
                    }
                    else
                    {
                        return typeof(AddInManager.SuperDocDocumentHandler);
                    }
            }

            throw new Exception("Unknown handler type");
        }

        /// <summary>
        /// Only the export, import and verify add-in kinds have an application base here; any other
        /// EAddInType value throws.
        /// </summary>
        public static Type GetBaseApplicationType(AddInManager.EAddInType AddInType)
        {
            switch (AddInType)
            {
                case AddInManager.EAddInType.ExportAddIn:

                    return typeof(ExportApplication);

                case AddInManager.EAddInType.ImportAddIn:

                    return typeof(ImportApplication);

                case AddInManager.EAddInType.VerifyAddIn:

                    return typeof(VerifyApplication);
            }

            throw new Exception("Unknown application type");
        }

        /// <summary>
        /// Finds the add-in class by the exact full name of BaseApplicationType, then reports true
        /// if any member of that class is named EventName. Returns false when no class derives
        /// directly from that type.
        /// </summary>
        public static bool DoesApplicationEventExist(AddInManager.EAddInType AddInType, string EventName, Type BaseApplicationType)
        {
            CodeClassLocation codeClassLoc = GetAddInClassInCode(BaseApplicationType.FullName);
            if (codeClassLoc == null)
                return false;

            foreach (CodeElement curMember in codeClassLoc.CodeClass.Children)
            {
                if (curMember.Name == EventName)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Opens the project item in code view if it is not already open and makes the window
        /// visible. It then activates the document and returns its text selection for the caller to
        /// move. The caret is not positioned on the class here.
        /// </summary>
        public static TextSelection ShowCodeClassLocationInEditor(CodeClassLocation CodeClassLoc)
        {

            TextSelection textSel = null;

            if (CodeClassLoc.ProjectItem.get_IsOpen(EnvDTE.Constants.vsViewKindCode) == false)
            {
                Window onNameWin = CodeClassLoc.ProjectItem.Open(EnvDTE.Constants.vsViewKindCode);
                onNameWin.Visible = true;
            }

            Document projDoc = CodeClassLoc.ProjectItem.Document;
            projDoc.Activate();

            textSel = (TextSelection)projDoc.Selection;

            return textSel;
        }
    }

    /// <summary>
    /// Pairs the code-model class with the project item that holds it. Callers can edit the class
    /// through CodeClass and open its file through ProjectItem.
    /// </summary>
    public class CodeClassLocation
    {
        public ProjectItem ProjectItem;
        public CodeClass CodeClass;

        public CodeClassLocation(ProjectItem projItem, CodeClass codeClass)
        {
            this.ProjectItem = projItem;
            this.CodeClass = codeClass;
        }
    }

    /// <summary>
    /// Shared static access point for the script explorer and the in-process host. Both stay null
    /// until code in this assembly assigns the internal fields. The Utils helpers dereference Host
    /// without a null check.
    /// </summary>
    public static class DataSingleton
    {
        internal static ScriptExplorer m_ScriptExplorer;
        internal static InProcessHost m_Host;

        static DataSingleton()
        {
            m_ScriptExplorer = null;
            m_Host = null;
        }

        public static ScriptExplorer Explorer
        {
            get { return m_ScriptExplorer; }
        }

        public static InProcessHost Host
        {
            get { return m_Host; }
        }
    }

    /// <summary>
    /// Derives from AxHost so that its protected static GetIPictureDispFromPicture can be called.
    /// The private constructor prevents creating instances.
    /// </summary>
    internal sealed class ConvertImage : System.Windows.Forms.AxHost
    {
        private ConvertImage()
            : base(null)
        {
        }

        /// <summary>
        /// Converts a managed image into an OLE picture object through the AxHost helper.
        /// </summary>
        public static stdole.IPictureDisp Convert2IPictureDisp(System.Drawing.Image image)
        {
            return (stdole.IPictureDisp)GetIPictureDispFromPicture(image);
        }

        /// <summary>
        /// Performs the same conversion as Convert2IPictureDisp, typed as StdPicture instead of
        /// IPictureDisp.
        /// </summary>
        public static stdole.StdPicture Convert2StdPicture(System.Drawing.Image image)
        {
            return (stdole.StdPicture)GetIPictureDispFromPicture(image);
        }
    }
}
