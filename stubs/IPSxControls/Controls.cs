// Stands in for the product WPF control library IPSxControls: the controls its callers' XAML names (plain WPF controls with the properties set there).
using System.Windows;
using System.Windows.Controls;

namespace IPSxControls
{
    public enum NumericUpDownMode { Integer, Decimal }

    /// <summary>A number box: Value (double) between Minimum and Maximum; ValueChanged when it changes.</summary>
    public partial class NumericUpDown : UserControl
    {
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(double), typeof(NumericUpDown),
            new FrameworkPropertyMetadata(0d, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((NumericUpDown)d).OnValueChanged((double)e.OldValue, (double)e.NewValue)));

        public static readonly RoutedEvent ValueChangedEvent = EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble, typeof(RoutedPropertyChangedEventHandler<double>), typeof(NumericUpDown));

        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double Minimum { get; set; } = double.MinValue;
        public double Maximum { get; set; } = double.MaxValue;
        public NumericUpDownMode Mode { get; set; }

        public event RoutedPropertyChangedEventHandler<double> ValueChanged { add { AddHandler(ValueChangedEvent, value); } remove { RemoveHandler(ValueChangedEvent, value); } }

        private void OnValueChanged(double oldValue, double newValue)
        {
            RaiseEvent(new RoutedPropertyChangedEventArgs<double>(oldValue, newValue, ValueChangedEvent));
        }
    }

    public partial class CircularWaitControl : UserControl { }
    public partial class CustomControl : UserControl { }
    public partial class ErrorBoxControl : UserControl { }
    public partial class ExpressionControl : UserControl { }
    public partial class FieldDescriptorControl : UserControl { }
    public partial class MaskControl : UserControl { }
    public partial class NameControl : UserControl { }
    public partial class ZoneProperties : WizardPageControl { }
    public partial class MultipleSelectionTreeView : TreeView { }
}
