// The designer-side model members of IPSxServiceApi that the project designer (026) calls, written from its calls (the designer runs only on Windows; members hold values).
using System;
using System.Collections.Generic;
using System.Linq;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class Activity
    {
        public bool IsManual { get { return ExecutionMode == ExecutionMode.Manual; } }
    }
    public partial class DocumentDefinition
    {
        public dynamic DeleteFirstPage { get; set; }
    }
    public partial class FunctionType
    {
        public dynamic Type { get; set; }
    }
    public partial class InputType : HierarchicalData
    {
        private string _plugin;
        /// <summary>The plug-in the input type runs: the one its definition names, else the one of its name (InputFile, InputScan).</summary>
        public dynamic Plugin { get { return _plugin ?? Name; } set { _plugin = value; } }
        internal bool NamesPlugin { get { return _plugin != null; } }
    }
    public partial class Project
    {
        /// <summary>The project's operations.</summary>
        public List<Settings> AllOperations { get { return Operations.ToList(); } }
        /// <summary>The project's AutoCapture parameter: a zone drawn on a sample becomes a field's source.</summary>
        public bool AutoCapture { get { return Parameters.FindParameter("AutoCapture", "Yes"); } }

        /// <summary>
        /// The variables the project's expressions and names can use, of the given type (Boolean, Integer, Double; none or
        /// String: all): the program's own by category, the counters of each batch and document type, the fields of the types
        /// (category Fields), those the project's operations set and the project's custom variables.
        /// </summary>
        public List<Variable> GetVariables(string type = null)
        {
            var all = new List<KeyValuePair<Variable, string>>();
            Action<string, string> add = (name, baseType) => all.Add(new KeyValuePair<Variable, string>(NewVariable(name, null), baseType));
            foreach (var name in new[] { "Batch.Name", "Batch.Type", "Document.Name", "Document.Type", "Page.Type", "Image.Zone", "Input.Folder", "Input.FileName" })
                add(name, "String");
            foreach (var name in new[] { "Batch.Counter", "Document.Counter", "Document.Count", "Page.Index", "Page.Count", "Input.PageIndex" })
                add(name, "Integer");
            foreach (var name in new[] { "Image.Front", "Image.Rear", "Image.IsBest", "Image.IsBitonal", "Image.IsGrayscale", "Image.IsColor" })
                add(name, "Boolean");
            foreach (BatchDefinition batch in Batches) add("Batch.Counters[" + batch.DisplayName + "]", "Integer");
            foreach (DocumentDefinition document in Documents) add("Document.Counters[" + document.DisplayName + "]", "Integer");
            foreach (var name in new[] { "Field", "Fields.Values", "Fields.Headers" })
                all.Add(new KeyValuePair<Variable, string>(NewVariable(name, "Fields"), "String"));
            foreach (var kind in new[] { new { Name = "Batch", Types = Batches.Cast<object>() }, new { Name = "Document", Types = Documents.Cast<object>() } })
                foreach (dynamic definition in kind.Types)
                    if (definition.Fields != null)
                        foreach (FieldDescriptor field in definition.Fields)
                            all.Add(new KeyValuePair<Variable, string>(NewVariable(kind.Name + "." + field.Name, "Fields"), VariableType(field)));
            foreach (var variable in GetVariablesFromOperations())
                all.Add(new KeyValuePair<Variable, string>(variable, variable.FullName == "Page.IsBlank" ? "Boolean" : "String"));
            foreach (var name in CustomVariables.Keys) all.Add(new KeyValuePair<Variable, string>(NewVariable(name, "Custom"), "String"));
            return all.Where(v => string.IsNullOrEmpty(type) || type.Equals("String", StringComparison.InvariantCultureIgnoreCase)
                || type.Equals(v.Value, StringComparison.InvariantCultureIgnoreCase)).Select(v => v.Key).ToList();
        }

        /// <summary>The variable type of a field's values: Boolean, Integer, Double, DateTime or String.</summary>
        private static string VariableType(FieldDescriptor field)
        {
            switch (field.Type == null ? BaseType.TypeString : field.Type.BaseType)
            {
                case BaseType.TypeBoolean: return "Boolean";
                case BaseType.TypeInt: return "Integer";
                case BaseType.TypeDecimal: case BaseType.TypeFloat: case BaseType.TypeDouble: return "Double";
                case BaseType.TypeDate: case BaseType.Date: return "DateTime";
                default: return "String";
            }
        }

        /// <summary>The project's variable of that name (ignoring case), or null when nothing in the project sets it.</summary>
        public Variable FindVariable(string name)
        {
            return GetVariables().FirstOrDefault(v => string.Equals(v.FullName, name, StringComparison.InvariantCultureIgnoreCase));
        }

        /// <summary>Gives a variable the value the program's expressions read (the designer shows naming samples with it).</summary>
        public void SetVariable(string name, object value)
        {
            ((IDictionary<string, object>)GlobalContext.Instance.Variables)[name] = value;
        }

        /// <summary>A variable named as expressions name it; its category is the part before the dot unless given, and its icon
        /// the application's image of that category.</summary>
        private static Variable NewVariable(string name, string category)
        {
            category = category ?? name.Split('.')[0];
            string icon = category == "Batch" ? "FolderImage" : category == "Document" ? "DocumentImage" : category == "Page" || category == "Image" ? "PageImage" : "TypesImage";
            return new Variable { ShortName = name, FullName = name, Category = category, Icon = icon };
        }

        /// <summary>
        /// The name a new batch (ItemType.Batch) or document gets: the naming expression of the type named typeName (without
        /// one, the default type, else the first) evaluated with variables, which gain the type's name (Batch.Type or
        /// Document.Type) and the counters, each counted up: the project's (Batch.Counter) and the type's (Batch.Counters[type]); without a naming or an empty result, the type's name (else Batch or Document).
        /// </summary>
        public string GetName(int itemType, IDictionary<string, object> variables, string typeName = null)
        {
            string kind = itemType == ItemType.Batch ? "Batch" : "Document";
            if (variables == null) variables = new Dictionary<string, object>();
            var types = itemType == ItemType.Batch ? Batches.Cast<dynamic>().ToList() : Documents.Cast<dynamic>().ToList();
            dynamic type = typeName != null ? types.FirstOrDefault(t => t.DisplayName == typeName)
                : types.FirstOrDefault(t => Equals(t.IsDefault, true)) ?? types.FirstOrDefault();
            if (type == null) return kind;
            variables[kind + ".Type"] = typeName = (string)type.DisplayName;
            // the new item counts in its type's counter and the project's (kept in the counters file)
            SetCounter(itemType, typeName, GetCounter(itemType, typeName) + 1);
            if (itemType == ItemType.Batch) BatchCounterValue = (int)(BatchCounterValue ?? 0) + 1; else DocumentCounterValue = (int)(DocumentCounterValue ?? 0) + 1;
            if (Path != null) WriteCounters();
            variables[kind + ".Counter"] = itemType == ItemType.Batch ? BatchCounterValue : DocumentCounterValue;
            variables[kind + ".Counters[" + typeName + "]"] = GetCounter(itemType, typeName);
            var naming = type.IndexingType == null ? null : type.IndexingType.Naming as IPSxCore.Expression.ExpressionBase;
            string name = naming == null ? null : Convert.ToString(naming.Evaluate(variables, false));
            return string.IsNullOrEmpty(name) ? (string)type.DisplayName : name;
        }
    }
    public partial class ProjectParameter
    {
        public dynamic Value { get; set; }
    }
    public partial class ScriptTypeCollection
    {
        /// <summary>Adds the script file (a .dll, .cs or .vb the designer's file dialog chose) as a script type of the project and gives it;
        /// a file in the project's folder is kept by its path relative to that folder.</summary>
        public ScriptType AddScript(string file)
        {
            var script = new ScriptType { DisplayName = System.IO.Path.GetFileName(file) };
            script.SetRelativePath(file, (Parent as Project)?.Path);
            Add(script);
            return script;
        }
        /// <summary>
        /// Compiles each script of the project (C# and VB sources with the framework's compilers, a .dll loaded as it is): its
        /// Errors and Warnings are the compiler's messages, its Functions the public static methods of its public classes,
        /// each typed by its result (Boolean, Integer, Double, DateTime, String).
        /// </summary>
        public void CompileScripts()
        {
            IPSxCore.Expression.ExpressionBase.ScriptFunctions.Clear();
            foreach (ScriptType script in this)
            {
                var errors = new List<string>();
                var warnings = new List<string>();
                var functions = new List<FunctionType>();
                string path = System.IO.Path.Combine((Parent as Project)?.Path ?? SystemVariables.GetProjectDirectory() ?? "", (string)script.Path ?? "");
                System.Reflection.Assembly assembly = null;
                string extension = System.IO.Path.GetExtension(path).ToLowerInvariant();
                try
                {
                    if (!System.IO.File.Exists(path))
                        errors.Add(path + ": " + new System.IO.FileNotFoundException().Message);
                    else if (extension == ".dll")
                        assembly = System.Reflection.Assembly.LoadFrom(path);
                    else if (extension == ".vb")
                        assembly = CompileVisualBasic(path, errors, warnings);
                    else
                    {
                        using (var compiler = System.CodeDom.Compiler.CodeDomProvider.CreateProvider("CSharp"))
                        {
                            var options = new System.CodeDom.Compiler.CompilerParameters(References) { GenerateInMemory = true };
                            var result = compiler.CompileAssemblyFromFile(options, path);
                            foreach (System.CodeDom.Compiler.CompilerError e in result.Errors)
                                (e.IsWarning ? warnings : errors).Add(string.Format("{0} ({1},{2}): {3} {4}", System.IO.Path.GetFileName(e.FileName), e.Line, e.Column, e.ErrorNumber, e.ErrorText));
                            if (errors.Count == 0) assembly = result.CompiledAssembly;
                        }
                    }
                    if (assembly != null)
                        foreach (var type in assembly.GetExportedTypes())
                            foreach (var method in type.GetMethods(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.DeclaredOnly))
                                if (!method.IsSpecialName)
                                {
                                    functions.Add(new FunctionType { Name = method.Name, DisplayName = method.Name, Type = BaseTypeName(method.ReturnType) });
                                    IPSxCore.Expression.ExpressionBase.ScriptFunctions[method.Name] = method;
                                }
                }
                catch (Exception e)   // a compiler or script that cannot be run here is that script's error
                {
                    errors.Add(System.IO.Path.GetFileName(path) + ": " + e.Message);
                    functions.Clear();
                }
                dynamic lists = script;
                if (lists.Errors == null) { lists.Errors = new List<string>(); lists.Warnings = new List<string>(); lists.Functions = new List<FunctionType>(); }
                Fill(lists.Errors, errors);
                Fill(lists.Warnings, warnings);
                Fill(lists.Functions, functions);
            }
        }

        /// <summary>What a script is compiled against: the framework's System and System.Core, Visual Basic's run-time, the core and this assembly.</summary>
        private static readonly string[] References = { typeof(object).Assembly.Location, typeof(Uri).Assembly.Location, typeof(Enumerable).Assembly.Location,
            typeof(Microsoft.VisualBasic.Strings).Assembly.Location, typeof(ScriptType).Assembly.Location, typeof(Project).Assembly.Location };

        /// <summary>Compiles a Visual Basic script with Roslyn's compiler (the framework's VB CodeDom compiler does not run under Mono), with a VB project's usual imports.</summary>
        private static System.Reflection.Assembly CompileVisualBasic(string path, List<string> errors, List<string> warnings)
        {
            var tree = Microsoft.CodeAnalysis.VisualBasic.VisualBasicSyntaxTree.ParseText(System.IO.File.ReadAllText(path), path: path);
            var compilation = Microsoft.CodeAnalysis.VisualBasic.VisualBasicCompilation.Create(System.IO.Path.GetFileNameWithoutExtension(path) + "_" + Guid.NewGuid().ToString("N"), new[] { tree },
                References.Select(r => Microsoft.CodeAnalysis.MetadataReference.CreateFromFile(r)), new Microsoft.CodeAnalysis.VisualBasic.VisualBasicCompilationOptions(Microsoft.CodeAnalysis.OutputKind.DynamicallyLinkedLibrary,
                    globalImports: Microsoft.CodeAnalysis.VisualBasic.GlobalImport.Parse("Microsoft.VisualBasic", "System", "System.Collections", "System.Collections.Generic", "System.Diagnostics", "System.Linq")));
            using (var image = new System.IO.MemoryStream())
            {
                var result = compilation.Emit(image);
                foreach (var d in result.Diagnostics.Where(d => d.Severity >= Microsoft.CodeAnalysis.DiagnosticSeverity.Warning))
                {
                    var at = d.Location.GetLineSpan().StartLinePosition;
                    (d.Severity == Microsoft.CodeAnalysis.DiagnosticSeverity.Warning ? warnings : errors).Add(string.Format("{0} ({1},{2}): {3} {4}", System.IO.Path.GetFileName(path), at.Line + 1, at.Character + 1, d.Id, d.GetMessage()));
                }
                return result.Success ? System.Reflection.Assembly.Load(image.ToArray()) : null;
            }
        }

        /// <summary>The script's list holds the items of the last compilation.</summary>
        private static void Fill(dynamic list, System.Collections.IEnumerable items)
        {
            list.Clear();
            foreach (dynamic item in items) list.Add(item);
        }

        private static string BaseTypeName(System.Type type)
        {
            if (type == typeof(bool)) return "Boolean";
            if (type == typeof(int) || type == typeof(long) || type == typeof(short)) return "Integer";
            if (type == typeof(double) || type == typeof(float) || type == typeof(decimal)) return "Double";
            if (type == typeof(DateTime)) return "DateTime";
            return type == typeof(string) ? "String" : type.Name;
        }
    }
}
