// Stands in for the product core IPSxCore: the types the project designer (026) names, written from its callers.
using System;
using System.Collections.Generic;

namespace IPSxCore
{
    /// <summary>The wizard service the designer registers (Core.Wizard).</summary>
    public interface IWizard { }

    /// <summary>What a wizard page asks of the wizard that hosts it.</summary>
    public interface IWizardController { bool CanBack(); bool CanNext(); bool CanFinish(); bool CanCancel(); void OnBack(); bool OnNext(); void OnFinish(); void OnCancel(); }

    /// <summary>The field-entry panel as the core sees it.</summary>
    public interface IFieldsetUI { }

    /// <summary>The settings of an operation stack, one per operation.</summary>
    public partial class SettingsCollection : HierarchicalDataCollection<Settings> { }

    public partial class FieldDescriptorCollection : HierarchicalDataCollection<FieldDescriptor> { }

    /// <summary>A timer that calls back once its interval has passed.</summary>
    public partial class Timer : System.Timers.Timer { }
}

namespace IPSxCore.Barcodes
{
    public enum eBarcodeType { eBarcodeType1D, eBarcodeType2D, IDRS_BC_PATCHCODE_2D }
    public partial class AdvancedBarcodeType { }
}

namespace IPSxCore.Expression
{
    public enum Operators { Variable, Compare, IsTrue, IsFalse, IsEmpty, And, Or, EqualsTo, LessThan, GreaterThan, Add, Substract, Multiply, Divide, Concat }

    public partial class Expression { }

    /// <summary>An operand or operator offered by the expression pages.</summary>
    public partial class ExpressionItem { }
}

namespace IdrsZone { internal static class _Ns { } }
namespace IdrsPatch { internal static class _Ns { } }
