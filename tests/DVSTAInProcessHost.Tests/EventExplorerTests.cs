/*
 * Runs the script-host plug-in against a fake IDE automation model and checks what it shows and
 * what it writes. `IdeObject` is a transparent proxy that answers each call from a
 * name-to-function table. Any member missing from that table answers with a default value or with
 * another empty `IdeObject`. Each test builds the project, code model and `DTE2` it needs from
 * these proxies and passes them to `InProcessHost.Initialize`. It then drives the plug-in's tool
 * window, helpers or form. The first test also pushes a saved CID over a named pipe. The other two
 * record each code-model call as "Name(arg0, arg1)" and compare that list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using DVSTAInProcessHost;
using EnvDTE;
using EnvDTE80;
using Microsoft.VisualStudio.Tools.Applications.DesignTime;
using Xunit;
using Zendelor.DCID.Interop;
using Zendelor.NamedPipes;

/// <summary>
/// The script host IDE's part in these tests: objects of its automation model answering from a table of members.
/// </summary>
class IdeObject : RealProxy, System.Runtime.Remoting.IRemotingTypeInfo
{
    /// <summary>
    /// Keys are member names with any "get_" prefix removed, so a property and a method are looked
    /// up the same way.
    /// </summary>
    readonly Dictionary<string, Func<object[], object>> m_Members;
    IdeObject(Type type, Dictionary<string, Func<object[], object>> members) : base(type) { m_Members = members; }

    /// <summary>
    /// Reads the arguments as name/value pairs, so their count must be even; an odd count makes the
    /// read at i + 1 run past the end.
    /// </summary>
    public static T Make<T>(params object[] nameValuePairs)
    {
        var members = new Dictionary<string, Func<object[], object>>();
        for (int i = 0; i < nameValuePairs.Length; i += 2)
        {
            // `v` is declared inside the loop, so each constant lambda keeps its own value rather
            // than the last one.
            object v = nameValuePairs[i + 1];
            // A value that is already a `Func<object[], object>` becomes the member itself and
            // receives the call's in-arguments. Any other value becomes a constant answer. A later
            // pair with the same name replaces an earlier one.
            members[(string)nameValuePairs[i]] = v as Func<object[], object> ?? (a => v);
        }
        return (T)new IdeObject(typeof(T), members).GetTransparentProxy();
    }

    /// <summary>
    /// A fresh enumerator is made on each `GetEnumerator` call, so the collection can be walked
    /// more than once; `Count` is fixed at the item count.
    /// </summary>
    public static T Collection<T>(params object[] items)
    {
        return Make<T>("GetEnumerator", (Func<object[], object>)(a => items.GetEnumerator()), "Count", items.Length);
    }

    /// <summary>
    /// Getter calls such as `get_Name` are looked up as "Name". A missing member yields null, which
    /// is then replaced by a default by the steps below.
    /// </summary>
    public override IMessage Invoke(IMessage msg)
    {
        var call = (IMethodCallMessage)msg;
        string name = call.MethodName.StartsWith("get_") ? call.MethodName.Substring(4) : call.MethodName;
        Func<object[], object> member;
        // Only `InArgs` reach the member function, so out parameters are never set by it.
        object result = m_Members.TryGetValue(name, out member) ? member(call.InArgs) : null;
        var returnType = ((System.Reflection.MethodInfo)call.MethodBase).ReturnType;
        // A value-type return gets its default (0, false, the first enum value), because null
        // cannot be unboxed for the caller.
        if (result == null && returnType.IsValueType && returnType != typeof(void)) result = Activator.CreateInstance(returnType);
        // any other object of the model answers with defaults (an object-typed one may be cast to whatever the caller needs)
        if (result == null && (returnType.IsInterface || returnType == typeof(object)) && !name.StartsWith("Item"))
            result = new IdeObject(returnType.IsInterface ? returnType : typeof(TextSelection), new Dictionary<string, Func<object[], object>>()).GetTransparentProxy();
        // Returns the call's own arguments unchanged along with the result.
        return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
    }

    public string TypeName { get; set; }
    /// <summary>
    /// Accepting every cast lets one proxy be cast to further interfaces, as in
    /// `(CodeElement)onValidate` or `(DTE)dte`.
    /// </summary>
    public bool CanCastTo(Type fromType, object o) { return true; }
}

public class EventExplorerTests
{
    /// <summary>
    /// Builds a class element carrying one attribute named "X4DHandler". The attribute's `Value`
    /// holds the handler type and name as source text, for example `EDataHandlerType.Field,
    /// "Amount"`. The given members are listed as its children.
    /// </summary>
    static CodeClass HandlerClass(string attributeValue, params CodeElement[] members)
    {
        return IdeObject.Make<CodeClass>("Kind", vsCMElement.vsCMElementClass,
            "Attributes", IdeObject.Collection<CodeElements>(IdeObject.Make<CodeAttribute>("Name", "X4DHandler", "Value", attributeValue)),
            "Children", IdeObject.Collection<CodeElements>(members));
    }

    [Fact]
    public void EventExplorer_ListsTheDocumentsAndEventsOfTheCidPushedByTheAddInManager()
    {
        // A new folder per run keeps saved CID files and project folders from meeting those of
        // other runs.
        string dir = Path.Combine(Path.GetTempPath(), "eventexplorer-" + Guid.NewGuid().ToString("N"));
        string projectDir = Path.Combine(dir, "DataScript", "Invoice", "Invoice");   // as 054's CreateAddIn lays it out
        Directory.CreateDirectory(projectDir);
        // The pipe name written to below is built from this variable, so each run uses a pipe name
        // no other run shares.
        Environment.SetEnvironmentVariable("DVSTA_AddInManager_ProcessID", "t" + Guid.NewGuid().ToString("N"));
        try
        {
            // the add-in's code as the IDE's code model shows it: a field handler, a document handler with a constraint and the global page handler
            CodeFunction onValidate = IdeObject.Make<CodeFunction>("Name", "OnValidate", "Kind", vsCMElement.vsCMElementFunction, "Attributes", IdeObject.Collection<CodeElements>());
            CodeFunction onPageExtracted = IdeObject.Make<CodeFunction>("Name", "OnPageExtracted", "Kind", vsCMElement.vsCMElementFunction, "Attributes", IdeObject.Collection<CodeElements>());
            CodeFunction checkGross = IdeObject.Make<CodeFunction>("Name", "CheckGross", "Kind", vsCMElement.vsCMElementFunction,
                "Attributes", IdeObject.Collection<CodeElements>(IdeObject.Make<CodeAttribute>("FullName", "Zendelor.AddIn.X4DConstraintHandlerAttribute", "Value", "\"GrossIsNetPlusVat\", EConstraintType.ValidatingConstraint, 10")));
            FileCodeModel code = IdeObject.Make<FileCodeModel>("CodeElements", IdeObject.Collection<CodeElements>(
                HandlerClass("EDataHandlerType.Field, \"Amount\"", (CodeElement)onValidate),
                HandlerClass("EDataHandlerType.Document, \"Invoice\"", (CodeElement)checkGross),
                HandlerClass("EDataHandlerType.Page, \"\"", (CodeElement)onPageExtracted)));
            Project project = IdeObject.Make<Project>("FullName", Path.Combine(projectDir, "Invoice.vbproj"),
                "ProjectItems", IdeObject.Collection<ProjectItems>(IdeObject.Make<ProjectItem>("Kind", EnvDTE.Constants.vsProjectItemKindPhysicalFile, "FileCodeModel", code)));
            ScriptExplorer explorer = null;
            // `CreateToolWindow2` gets the control's type name as its third argument. The fake
            // creates that control itself so the test can reach it, and returns an empty `Window`.
            DTE2 dte = IdeObject.Make<DTE2>("Windows", IdeObject.Make<Windows2>("CreateToolWindow2", (Func<object[], object>)(a =>
            {
                explorer = (ScriptExplorer)Activator.CreateInstance(typeof(ScriptExplorer).Assembly.GetType((string)a[2]));
                return IdeObject.Make<Window>();
            })));

            var host = new InProcessHost();
            host.Initialize(new HostAdapter((DTE)dte, project));
            // Fails if `Initialize` never asked for a tool window.
            Assert.NotNull(explorer);

            // the add-in manager pushes the client's CID as 054's IDEController.SetExternalCID does
            CID cid = new CIDClass();
            // One document template, one text-field region template named "Amount" and one
            // document "Invoice" match the handler classes declared above.
            cid.DocumentTemplates.Create("InvoiceTemplate");
            cid.RegionTemplates.Create("Amount", ERegionType.TextField);
            cid.Documents.Create("Invoice", "InvoiceTemplate");
            string file = Path.Combine(dir, "VSTA_CID.zip");
            cid.SaveToFile(file, Zendelor.LibDGraph2.Interop.EPersistFormat.ftZipCID);
            using (var pipe = new ClientPipeConnection("DVSTAIPHDataScriptPipe" + Environment.GetEnvironmentVariable("DVSTA_AddInManager_ProcessID"), "."))
            {
                pipe.Connect();
                // The message names the saved zip in brackets; the connection is disposed right
                // after the write.
                pipe.Write("Use CID [" + file + "]");
            }

            TreeView tree = explorer.Controls.OfType<TreeView>().Single();
            // The tree may fill after the write returns, so this polls up to 100 × 100 ms (about
            // 10 s) for six root nodes. On timeout the next assert reports what is there.
            for (int i = 0; i < 100 && tree.Nodes.Count < 6; i++) System.Threading.Thread.Sleep(100);
            Assert.Equal(new[] { "Document templates", "Region templates", "Page - global", "Pages - individual", "Document definitions", "SuperDocs" },
                tree.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
            // The field handler declared for "Amount" is listed under the region template of that
            // name.
            Assert.Equal(new[] { "OnValidate" }, tree.Nodes["Region templates"].Nodes["Amount"].Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
            Assert.Equal(new[] { "OnPageExtracted" }, tree.Nodes["Page - global"].Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
            TreeNode invoice = tree.Nodes["Document definitions"].Nodes["Invoice"];
            // The constraint node takes its text from the first attribute argument,
            // "GrossIsNetPlusVat".
            Assert.Equal(new[] { "GrossIsNetPlusVat" }, invoice.Nodes["Constraints"].Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
            // The constraint type in the attribute, `EConstraintType.ValidatingConstraint`,
            // becomes the node's image key.
            Assert.Equal("ValidatingConstraint", invoice.Nodes["Constraints"].Nodes[0].ImageKey);
            host.Shutdown();
        }
        finally
        {
            // An `IOException` while deleting is swallowed, so a file still in use does not fail
            // an otherwise passing test.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }
    }

    [Fact]
    public void AddingAHandler_WritesItsClassIntoTheAddInsScriptFile()
    {
        var calls = new List<string>();
        // Each recorded call is logged as name plus its first two arguments as strings, and
        // returns null to the caller.
        Func<string, Func<object[], object>> record = what => a => { calls.Add(what + "(" + string.Join(", ", a.Take(2).Select(x => Convert.ToString(x))) + ")"); return null; };
        CodeClass created = IdeObject.Make<CodeClass>("AddBase", record("AddBase"), "AddAttribute", record("AddAttribute"));
        // `AddClass` is logged and then returns the recording class, so the later `AddBase` and
        // `AddAttribute` calls are logged too.
        ProjectItem script = IdeObject.Make<ProjectItem>("FileCodeModel", IdeObject.Make<FileCodeModel>("AddClass", (Func<object[], object>)(a => { record("AddClass")(a); return created; })));
        // `ProjectItems` enumerates as empty, but `Item("DataScriptApp.vb")` returns the script
        // item; any other name gives null.
        Project project = IdeObject.Make<Project>("FullName", Path.Combine(Path.GetTempPath(), "DataScript", "Invoice", "Invoice", "Invoice.vbproj"),
            "CodeModel", IdeObject.Make<CodeModel>("Language", CodeModelLanguageConstants.vsCMLanguageVB),
            "ProjectItems", IdeObject.Make<ProjectItems>("GetEnumerator", (Func<object[], object>)(a => new object[0].GetEnumerator()),
                "Item", (Func<object[], object>)(a => (string)a[0] == "DataScriptApp.vb" ? script : null)));
        DTE2 dte = IdeObject.Make<DTE2>("Windows", IdeObject.Make<Windows2>("CreateToolWindow2", (Func<object[], object>)(a => IdeObject.Make<Window>())));
        new InProcessHost().Initialize(new HostAdapter((DTE)dte, project));

        // as the explorer's "add handler" menu asks the plug-in's helpers (internal to it)
        object location = typeof(ScriptExplorer).Assembly.GetType("DVSTAInProcessHost.Utils").GetMethod("GetHandlerClassInCode")
            .Invoke(null, new object[] { Zendelor.AddIn.EDataHandlerType.Field, "Net Amount", typeof(Zendelor.AddIn.AddInManager.FieldHandler), true });

        Assert.NotNull(location);
        // "Net Amount" loses its space and gains the handler-type suffix, giving
        // "NetAmountFieldHandler". The attribute's second logged argument is the whole source text
        // `EDataHandlerType.Field, "Net Amount"`.
        Assert.Equal(new[] { "AddClass(NetAmountFieldHandler, 0)", "AddBase(Zendelor.AddIn.AddInManager.FieldHandler, -1)", "AddAttribute(X4DHandler, EDataHandlerType.Field, \"Net Amount\")" }, calls.ToArray());
    }

    [Fact]
    public void TheConstraintForm_AddsAConstraintMethodWithItsAttributes()
    {
        var calls = new List<string>();
        Func<string, Func<object[], object>> record = what => a => { calls.Add(what + "(" + string.Join(", ", a.Take(2).Select(x => Convert.ToString(x))) + ")"); return null; };
        // The function `AddFunction` returns; it logs attribute and parameter calls.
        CodeFunction added = IdeObject.Make<CodeFunction>("AddAttribute", record("AddAttribute"), "AddParameter", record("AddParameter"));
        // The one class in the code model is a Document handler for "Invoice", matching the
        // `TreeNodeData` given to the form below.
        CodeClass invoiceHandler = IdeObject.Make<CodeClass>("Kind", vsCMElement.vsCMElementClass, "Name", "InvoiceDocumentHandler",
            "Attributes", IdeObject.Collection<CodeElements>(IdeObject.Make<CodeAttribute>("Name", "X4DHandler", "Value", "EDataHandlerType.Document, \"Invoice\"")),
            "Children", IdeObject.Collection<CodeElements>(),
            "AddFunction", (Func<object[], object>)(a => { record("AddFunction")(a); return added; }));
        ProjectItem script = IdeObject.Make<ProjectItem>("Kind", EnvDTE.Constants.vsProjectItemKindPhysicalFile,
            "FileCodeModel", IdeObject.Make<FileCodeModel>("CodeElements", IdeObject.Collection<CodeElements>(invoiceHandler)));
        Project project = IdeObject.Make<Project>("FullName", Path.Combine(Path.GetTempPath(), "DataScript", "Invoice", "Invoice", "Invoice.vbproj"),
            "CodeModel", IdeObject.Make<CodeModel>("Language", CodeModelLanguageConstants.vsCMLanguageVB),
            "ProjectItems", IdeObject.Collection<ProjectItems>(script));
        DTE2 dte = IdeObject.Make<DTE2>("Windows", IdeObject.Make<Windows2>("CreateToolWindow2", (Func<object[], object>)(a => IdeObject.Make<Window>())));
        var host = new InProcessHost();
        host.Initialize(new HostAdapter((DTE)dte, project));

        var form = new ConstraintForm(host, new TreeNodeData(Zendelor.AddIn.EDataHandlerType.Document, "Invoice"));
        // Reads the form's private control fields by name so the test can fill them without
        // showing the form.
        Func<string, object> control = n => typeof(ConstraintForm).GetField(n, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form);
        ((TextBox)control("textName")).Text = "Gross check";
        ((ComboBox)control("comboType")).SelectedIndex = 0;
        ((MaskedTextBox)control("textPriority")).Text = "20";
        ((DataGridView)control("gridFields")).Rows.Add("Gross", false, true);
        // The click handler runs on its own thread so that, if it blocks, `Join` gives up after 10
        // s and the test fails instead of hanging.
        var click = new System.Threading.Thread(() => typeof(ConstraintForm).GetMethod("btAddConstraint_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(form, new object[] { control("btAddConstraint"), EventArgs.Empty }));
        click.Start();
        Assert.True(click.Join(10000), "the form asked something");

        // "Gross check" becomes function name "Grosscheck" and stays the constraint's name. Type
        // index 0 maps to `ValidatingConstraint` and the priority text "20" to 20. The grid row
        // ("Gross", false, true) becomes one `X4DUseField` attribute. The two parameters are added
        // last.
        Assert.Equal(new[] {
            "AddFunction(Grosscheck, vsCMFunctionFunction)",
            "AddAttribute(X4DConstraintHandler, \"Gross check\", EConstraintType.ValidatingConstraint, 20)",
            "AddAttribute(X4DUseField, \"Gross\", False, True)",
            "AddParameter(Result, Zendelor.AddIn.DRID.RID)", "AddParameter(Fields, FieldDictionary)" }, calls.ToArray());
    }
}
