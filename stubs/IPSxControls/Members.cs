// Stands in for the product WPF control library IPSxControls: members written from their callers.
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxControls
{
    public partial class CircularWaitControl
    {
    }
    public partial class CustomControl
    {
    }
    public partial class ErrorBoxControl
    {
    }
    public partial class ExpressionControl
    {
    }
    public partial class FieldDescriptorControl
    {
    }
    public partial class MaskControl
    {
    }
    public partial class MultipleSelectionTreeView
    {
    }
    public partial class NameControl
    {
    }
    public partial class NumericUpDown
    {
    }
    public partial class ZoneProperties
    {
    }
}
