// Stands in for the product WPF control library IPSxControls: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxControls
{
    public partial class ExpressionControl
    {
        // The expression's text in a box (bound to the expression given, else to the DataContext's), and its samples to pick from.
        private readonly System.Windows.Controls.TextBox _text = new System.Windows.Controls.TextBox();
        private readonly System.Windows.Controls.ComboBox _samples = new System.Windows.Controls.ComboBox { DisplayMemberPath = "Name", Width = 24 };
        public ExpressionControl()
        {
            _text.SetBinding(System.Windows.Controls.TextBox.TextProperty, new System.Windows.Data.Binding("Expression") { Mode = System.Windows.Data.BindingMode.TwoWay, UpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged });
            _samples.SelectionChanged += (s, e) => { if (_samples.SelectedItem is ExpressionSample sample) _text.Text = sample.Expression; };
            var panel = new System.Windows.Controls.DockPanel();
            System.Windows.Controls.DockPanel.SetDock(_samples, System.Windows.Controls.Dock.Right);
            panel.Children.Add(_samples);
            panel.Children.Add(_text);
            Content = panel;
        }
        private IPSxCore.Expression.ExpressionBase _expression;
        /// <summary>The expression edited.</summary>
        public IPSxCore.Expression.ExpressionBase Expression { get { return _expression; } set { _expression = value; if (value == null) _text.ClearValue(DataContextProperty); else _text.DataContext = value; } }
        private System.Collections.ObjectModel.ObservableCollection<ExpressionSample> _sampleList;
        /// <summary>The sample expressions offered.</summary>
        public System.Collections.ObjectModel.ObservableCollection<ExpressionSample> Samples { get { return _sampleList; } set { _sampleList = value; _samples.ItemsSource = value; } }
        /// <summary>The item the expression belongs to (the wizard's object).</summary>
        public object WizardObject { get; set; }
    }
    public static partial class ExpressionExtension
    {
        /// <summary>
        /// The samples (a new list when null) with the standard ones added after them: with system the program's variables
        /// (user, project), with date today's date, with naming a date-and-time stamp (names that don't repeat); empty adds the
        /// empty expression and counter the page index of the input.
        /// </summary>
        public static System.Collections.ObjectModel.ObservableCollection<ExpressionSample> AddExpressions(this System.Collections.ObjectModel.ObservableCollection<ExpressionSample> samples,
            bool empty, bool system, bool date, bool naming = false, bool counter = false)
        {
            samples = samples ?? new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>();
            if (empty) samples.Add(new ExpressionSample("", ""));
            if (system)
            {
                samples.Add(new ExpressionSample("UserName", "System.UserName"));
                samples.Add(new ExpressionSample("ProjectName", "System.ProjectName"));
            }
            if (date) samples.Add(new ExpressionSample("Date", "String(Now, \"yyyy-MM-dd\")"));
            if (naming) samples.Add(new ExpressionSample("DateTime", "String(Now, \"yyyyMMdd_HHmmss\")"));
            if (counter) samples.Add(new ExpressionSample("PageIndex", "Page.Index"));
            return samples;
        }
    }
}
