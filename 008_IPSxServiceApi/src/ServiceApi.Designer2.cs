// The designer-side model members of IPSxServiceApi that the project designer (026) calls, written from its calls (the designer runs only on Windows; members hold values, methods no job here runs throw).
using System;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class Activity
    {
        public dynamic IsManual { get; set; }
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
        public dynamic Plugin { get; set; }
    }
    public partial class PageDefinition
    {
        public dynamic Operations { get; set; }
    }
    public partial class Project
    {
        public System.Collections.Generic.List<Settings> AllOperations { get; set; } = new System.Collections.Generic.List<Settings>();
        public dynamic AutoCapture { get; set; }
        public dynamic FindVariable(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetVariables(params object[] args) { throw new NotImplementedException(); }
        public dynamic SetVariable(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ProjectParameter
    {
        public dynamic Value { get; set; }
    }
    public partial class ScriptTypeCollection
    {
        public dynamic CompileScripts(params object[] args) { throw new NotImplementedException(); }
    }
}
