// The missing part of IPSxServiceApi: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxServiceApi
{
    public partial class Activity
    {
        public dynamic IsManual { get; set; }
    }
    public partial class BooleanExpression
    {
        public BooleanExpression(params object[] args) { }
        public BooleanExpression() { }
        public virtual dynamic Evaluate(params object[] args) { throw new NotImplementedException(); }
        public dynamic Expression { get; set; }
        public virtual dynamic Parse(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class DataSourceType
    {
        public DataSourceType(params object[] args) { }
        public DataSourceType() { }
    }
    public partial class DocumentDefinition
    {
        public dynamic CurrentImages { get; set; }
        public dynamic DeleteFirstPage { get; set; }
    }
    public partial class ExpressionBase
    {
        public dynamic Expression { get; set; }
    }
    public partial class FunctionType
    {
        public dynamic Type { get; set; }
    }
    public partial class InputType
    {
        public virtual dynamic Clone(params object[] args) { throw new NotImplementedException(); }
        public dynamic DisplayName { get; set; }
        public dynamic Plugin { get; set; }
    }
    public partial class OutputType
    {
        public OutputType(params object[] args) { }
        public OutputType() { }
        public virtual dynamic AddDestination(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ClearDestinations(params object[] args) { throw new NotImplementedException(); }
        public dynamic Condition { get; set; }
        public dynamic Destinations { get; set; }
        public dynamic Filename { get; set; }
        public virtual dynamic ForceRefresh(params object[] args) { throw new NotImplementedException(); }
        public dynamic Format { get; set; }
        public virtual dynamic GenerateName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic RemoveDestination(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class PageDefinition
    {
        public PageDefinition(params object[] args) { }
        public PageDefinition() { }
        public dynamic Condition { get; set; }
        public dynamic CurrentImage { get; set; }
        public dynamic CurrentImages { get; set; }
        public dynamic Description { get; set; }
        public dynamic EnableFingerPrint { get; set; }
        public virtual dynamic GenerateName(params object[] args) { throw new NotImplementedException(); }
        public dynamic HasFingerprint { get; set; }
        public dynamic Operations { get; set; }
    }
    public partial class Project
    {
        public virtual dynamic AddOperation(params object[] args) { throw new NotImplementedException(); }
        public dynamic AllOperations { get; set; }
        public dynamic AutoCapture { get; set; }
        public dynamic BatchCounterValue { get; set; }
        public dynamic DocumentCounterValue { get; set; }
        public virtual dynamic FindVariable(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetCounter(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetPages(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUniqueBatchDefinitionName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUniqueDataSourceName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUniqueDocumentDefinitionName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUniqueOutputTypeName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUniquePageDefinitionName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetVariables(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetVariablesFromOperations(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetZones(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ResetFingerPrint(params object[] args) { throw new NotImplementedException(); }
        public dynamic ScanFromFiles { get; set; }
        public virtual dynamic SetParameter(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SetVariable(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic UpdateDataContext(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic UpdateDataSources(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic WriteCounters(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ProjectParameter
    {
        public ProjectParameter(params object[] args) { }
        public ProjectParameter() { }
        public virtual dynamic GenerateName(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsDefault { get; set; }
        public dynamic ParameterList { get; set; }
        public dynamic Value { get; set; }
    }
    public partial class ProjectParametersCollection
    {
        public ProjectParametersCollection(params object[] args) { }
        public ProjectParametersCollection() { }
    }
    public partial class ScriptTypeCollection
    {
        public virtual dynamic CompileScripts(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class WizardDialog
    {
        public WizardDialog(params object[] args) { }
        public WizardDialog() { }
        public virtual dynamic BeginLoading(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic EndLoading(params object[] args) { throw new NotImplementedException(); }
    }
}
