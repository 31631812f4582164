// Stands in for the product WPF control library IPSxControls: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxControls
{
    public partial class ExpressionControl
    {
        public dynamic Expression { get; set; }
        public dynamic Samples { get; set; }
        public dynamic WizardObject { get; set; }
    }
    public partial class ExpressionExtension
    {
        public static dynamic AddExpressions(params object[] args) { throw new NotImplementedException(); }
    }
}
