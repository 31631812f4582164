/*
 * Builds the text of a boolean condition from a chosen variable, an operator and a string value,
 * and stores it on the wizard as its condition. The variable list is built lazily from the current
 * project's operations, and the operator list is filled in the constructor with `!IsNullOrEmpty`
 * preselected. Refresh shows only the inputs the chosen operator uses. Validate strips surrounding
 * quotes from the value, picks one expression shape per operator, and writes the result to both
 * the wizard's new BooleanExpression and, when present, its ExpressionBase. CanNext is fixed to
 * false.
 */
using IPSxControls;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using IPSxCore.Expression;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddIdentificationBasedOnExpressionControl.xaml
    /// </summary>
    public partial class AddIdentificationBasedOnExtractDataControl : WizardPageControl
    {
        private readonly WizardControl _wizard;
        /// <summary>
        /// Stays null until Zones is first read while a project is open. After that it is built
        /// once and reused.
        /// </summary>
        private ObservableCollection<ExpressionItem> _zones;
        public ObservableCollection<ExpressionItem> Zones
        {
            get
            {
                // With no open project this returns null, which is why the constructor checks
                // Zones for null before selecting.
                if (_zones == null && Project.Current != null)
                {
                    _zones = new ObservableCollection<ExpressionItem>();
                    List<Variable> fields = Project.Current.GetVariablesFromOperations();
                    // Each project variable becomes one list entry. The entry's Variable is what
                    // Validate later uses for the expression's left side.
                    foreach (Variable vblFld in fields)
                        _zones.Add(new ExpressionItem(vblFld));
                }
                return _zones;
            }
        }

        /// <summary>
        /// The text the variable is compared against. Validate may rewrite it in place to remove
        /// one leading and one trailing double quote.
        /// </summary>
        public string StringValue { get; set; }

        /// <summary>
        /// A value below 1 makes Validate emit the shorter three-argument Contains form. Any
        /// positive value is inserted as an extra argument.
        /// </summary>
        public int Substitutions { get; set; }
        public ObservableCollection<ExpressionItem> Operators { get; private set; }

        public AddIdentificationBasedOnExtractDataControl(WizardControl wizard)
        {
            Operators = new ObservableCollection<ExpressionItem>();
            _wizard = wizard;
            // Set before InitializeComponent so that bindings in the markup resolve against this
            // control's own Zones, Operators, StringValue and Substitutions.
            this.DataContext = this;
            InitializeComponent();

            // Preselects the first variable so that IsValid passes straight away whenever the
            // project has at least one.
            if (Zones != null && Zones.Count > 0)
                lstZones.SelectedIndex = 0;

            // The first argument is the code Validate and Refresh switch on. The second is the
            // localized caption shown in the combo box.
            Operators.Add(new ExpressionItem("==", Babl.GetString("EqualsExpr")));
            Operators.Add(new ExpressionItem("!=", Babl.GetString("NotEqualsExpr")));
            Operators.Add(new ExpressionItem("<", Babl.GetString("LessThanExpr")));
            Operators.Add(new ExpressionItem("<=", Babl.GetString("LessThanOrEqualsExpr")));
            Operators.Add(new ExpressionItem(">", Babl.GetString("GreaterThanExpr")));
            Operators.Add(new ExpressionItem(">=", Babl.GetString("GreaterThanOrEqualsExpr")));
            Operators.Add(new ExpressionItem("IsNullOrEmpty", Babl.GetString("IsNullOrEmptyExpr")));
            Operators.Add(new ExpressionItem("!IsNullOrEmpty", Babl.GetString("IsNotNullOrEmptyExpr")));
            Operators.Add(new ExpressionItem("Contains", Babl.GetString("ContainsExpr")));
            Operators.Add(new ExpressionItem("!Contains", Babl.GetString("NotContainsExpr")));
            Operators.Add(new ExpressionItem("Match", Babl.GetString("MatchingExpr")));
            Operators.Add(new ExpressionItem("!Match", Babl.GetString("NotMatchingExpr")));
            cbxStringOperator.ItemsSource = Operators;
            // The index depends on the order of the Add calls above, counting from 0.
            cbxStringOperator.SelectedIndex = 7; //!IsNullOrEmpty
            // Brings the visibility of the value, match-case and substitution inputs in line with
            // the default operator.
            Refresh();
        }

        /// <summary>
        /// Double-clicking a variable moves the wizard forward as if Next were pressed.
        /// </summary>
        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            {
                if (_wizard != null)
                    _wizard.OnNext();
            }
        }

        private void cbxStringOperator_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Refresh();
        }

        /// <summary>
        /// Nothing selected, `IsNullOrEmpty` or `!IsNullOrEmpty` hides the value text box and the
        /// match-case box. The substitution count is only shown for `Contains` and `!Contains`.
        /// </summary>
        private void Refresh()
        {
            ExpressionItem selectedOp = cbxStringOperator.SelectedItem as ExpressionItem;
            bool showString = (selectedOp != null && !selectedOp.Code.Equals("IsNullOrEmpty") && !selectedOp.Code.Equals("!IsNullOrEmpty"));
            lblStringValue.Visibility = showString ? Visibility.Visible : Visibility.Collapsed;
            txtStringValue.Visibility = showString ? Visibility.Visible : Visibility.Collapsed;
            cbxMatchCase.Visibility = showString ? Visibility.Visible : Visibility.Collapsed;

            bool showSubstitutions = selectedOp != null && selectedOp.Code.Equals("Contains");
            lblSubstitutions.Visibility = showSubstitutions ? Visibility.Visible : Visibility.Collapsed;
            nudSubstitutions.Visibility = showSubstitutions ? Visibility.Visible : Visibility.Collapsed;

            bool showInverseSubstitutions = selectedOp != null && selectedOp.Code.Equals("!Contains");
            // These later assignments overwrite the two above, so they decide whether the
            // substitution inputs end up visible.
            lblSubstitutions.Visibility = (showSubstitutions || showInverseSubstitutions) ? Visibility.Visible : Visibility.Collapsed;
            nudSubstitutions.Visibility = (showSubstitutions || showInverseSubstitutions) ? Visibility.Visible : Visibility.Collapsed;
        }

        public override bool CanNext()
        {
            return false;
        }

        public override bool IsValid()
        {
            // Passes only with an open project and a selected variable.
            if (Project.Current == null)
                return false;
            return (lstZones.SelectedItem != null);
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            ExpressionItem selectedItem = lstZones.SelectedItem as ExpressionItem;
            // Without a selected variable nothing is built and the wizard's condition is left as
            // it was, yet the method still returns true.
            if (selectedItem != null)
            {
                Variable vbl = selectedItem.Variable;
                string expression = vbl.FullName;

                if (String.IsNullOrEmpty(StringValue))
                    StringValue = "";
                // For example, input `"abc"` becomes `abc`. Only one quote is removed from each
                // end, and only when it is there.
                if (StringValue.StartsWith("\""))
                    StringValue = StringValue.Substring(1);
                if (StringValue.EndsWith("\""))
                    StringValue = StringValue.Substring(0, StringValue.Length - 1);

                // Concatenating this bool produces "True" or "False". For example, Contains with
                // Substitutions 2 and match case off gives `Contains(X, "abc", 2, True)`, where X
                // is the variable's FullName.
                bool ignoreCase = !cbxMatchCase.IsChecked.Value;
                ExpressionItem selectedOp = cbxStringOperator.SelectedItem as ExpressionItem;
                if (selectedOp.Code.Equals("Match"))
                    expression = "Match(" + expression + ", \"" + StringValue + "\")";
                else if (selectedOp.Code.Equals("!Match"))
                    expression = "!Match(" + expression + ", \"" + StringValue + "\")";
                else if (selectedOp.Code.Equals("Contains") && Substitutions < 1)
                    expression = "Contains(" + expression + ", \"" + StringValue + "\", " + ignoreCase + ")";
                else if (selectedOp.Code.Equals("Contains") && Substitutions > 0)
                    expression = "Contains(" + expression + ", \"" + StringValue + "\", " + Substitutions + ", " + ignoreCase + ")";
                else if (selectedOp.Code.Equals("!Contains") && Substitutions < 1)
                    expression = "!Contains(" + expression + ", \"" + StringValue + "\", " + ignoreCase + ")";
                else if (selectedOp.Code.Equals("!Contains") && Substitutions > 0)
                    expression = "!Contains(" + expression + ", \"" + StringValue + "\", " + Substitutions + ", " + ignoreCase + ")";
                else if (selectedOp.Code.Equals("IsNullOrEmpty"))
                    expression = "IsNullOrEmpty(" + expression + ")";
                else if (selectedOp.Code.Equals("!IsNullOrEmpty"))
                    expression = "(!IsNullOrEmpty(" + expression + "))";
                else
                {
                    // The operator is written out literally when match case is on or it is an
                    // ordering operator; otherwise "==" and "!=" become a case-insensitive Equals.
                    if (cbxMatchCase.IsChecked.Value || (!selectedOp.Code.Equals("==") && !selectedOp.Code.Equals("!=")))
                        expression = expression + " " + selectedOp.Code + " \"" + StringValue + "\"";
                    else
                        expression = "Equals(" + expression + ",\"" + StringValue + "\", true)";

                    // The "!" is put before the Equals call only, giving !Equals(...) for "!=" with
                    // match case off.
                    if (selectedOp.Code.Equals("!=") && !cbxMatchCase.IsChecked.Value)
                        expression = "!" + expression;
                }

                // Replaces any previous condition object rather than editing it.
                _wizard.Condition = new BooleanExpression();
                _wizard.Condition.Expression = expression;

                // Keeps an expression the wizard is editing in step with the newly built text.
                if (_wizard.ExpressionBase != null)
                    _wizard.ExpressionBase.Expression = _wizard.Condition.Expression;
            }

            return true;
        }
    }
}
