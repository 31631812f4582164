/*
 * Wizard page that turns a chosen extracted zone value and a comparison into a boolean expression
 * string for separating batches or documents. The constructor fills the operator list and selects
 * a default, and refresh shows only the inputs the chosen operator needs. Validate builds the
 * expression text from the zone's full name, the operator, StringValue, Substitutions and the
 * match-case box. It then stores the result on the shared wizard as a new Condition, copies it to
 * ExpressionBase, and sets DeleteFirstPage on the batch or document definition for the current
 * flow.
 */
using IPSxServiceApi;
using System.Windows.Controls;
using IPSxCore;
using IPSxCore.Expression;
using System;
using IPSxControls;
using System.Collections.ObjectModel;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddSeparationBasedOnExtractDataControl.xaml
    /// </summary>
    public partial class AddSeparationBasedOnExtractDataControl : WizardPageControl
    {
        /// <summary>
        /// Built on first read from the project's operation variables, one ExpressionItem per
        /// variable, then cached; it stays null while no project is open, and a read after a
        /// project opens builds it.
        /// </summary>
        public ObservableCollection<ExpressionItem> Zones
        {
            get
            {
                if (_zones == null && Project.Current != null)
                {
                    _zones = new ObservableCollection<ExpressionItem>();
                    foreach (var zone in Project.Current.GetVariablesFromOperations())
                        _zones.Add(new ExpressionItem(zone));
                }
                return _zones;
            }
        }
        /// <summary>
        /// Comparison text; Validate strips one surrounding pair of quotes and writes the result
        /// back here.
        /// </summary>
        public string StringValue { get; set; }
        /// <summary>
        /// Count passed to Contains or !Contains when above zero; zero or a negative value selects
        /// the shorter form without a count.
        /// </summary>
        public int Substitutions { get; set; }
        public ObservableCollection<ExpressionItem> Operators { get; private set; }

        private ObservableCollection<ExpressionItem> _zones = null;
        /// <summary>
        /// Shared wizard that Validate writes the condition into and whose OnNext a double-click
        /// calls.
        /// </summary>
        private WizardControl _wizard = null;
        /// <summary>
        /// Given by the caller and copied to DeleteFirstPage by Validate for the current flow.
        /// </summary>
        private bool _deleteSeparator = false;

        public AddSeparationBasedOnExtractDataControl(WizardControl wizard, bool deleteSeparator)
        {
            Operators = new ObservableCollection<ExpressionItem>();
            _wizard = wizard;
            _deleteSeparator = deleteSeparator;
            // Set before InitializeComponent so bindings created while loading the XAML resolve
            // against this instance.
            this.DataContext = this;
            InitializeComponent();
            if (Zones.Count > 0)
                lstZones.SelectedIndex = 0;

            // The first argument is the code that refresh and Validate compare and that Validate
            // writes into the expression; the second is a localized text from Babl.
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
            // Index 7 is !IsNullOrEmpty, so the page opens with a test that needs no value, and
            // refresh then hides the value and substitution inputs.
            cbxStringOperator.SelectedIndex = 7;
            refresh();
        }

        /// <summary>
        /// Double-clicking a zone calls the wizard's OnNext.
        /// </summary>
        private void listViewItem_MouseDoubleClick(object sender, System.Windows.RoutedEventArgs e)
        {
            if (_wizard != null)
                _wizard.OnNext();
        }

        private void cbxStringOperator_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            refresh();
        }

        /// <summary>
        /// Shows the value text, its label and the match-case box for every operator except
        /// IsNullOrEmpty and !IsNullOrEmpty, and shows the substitution count only for Contains and
        /// !Contains; with nothing selected all of them are collapsed.
        /// </summary>
        private void refresh()
        {
            ExpressionItem item = cbxStringOperator.SelectedItem as ExpressionItem;
            bool visible = item != null && !item.Code.Equals("IsNullOrEmpty") && !item.Code.Equals("!IsNullOrEmpty");

            lblStringValue.Visibility = visible ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
            txtStringValue.Visibility = visible ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
            cbxMatchCase.Visibility = visible ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;

            bool visible2 = item != null && item.Code.Equals("Contains");
            lblSubstitutions.Visibility = visible2 ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
            (nudSubstitutions as System.Windows.UIElement).Visibility = visible2 ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;

            bool visible3 = item != null && item.Code.Equals("!Contains");
            // This second assignment is the one that takes effect, covering both Contains and
            // !Contains.
            lblSubstitutions.Visibility = visible2 || visible3 ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
            (nudSubstitutions as System.Windows.UIElement).Visibility = visible2 || visible3 ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
        }

        /// <summary>
        /// Requires an open project and a selected zone.
        /// </summary>
        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;
            if (lstZones.SelectedItem == null)
                return false;
            return true;
        }

        /// <summary>
        /// Returns false only when no project is open; with no zone selected it leaves the wizard
        /// untouched and still returns true.
        /// </summary>
        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            ExpressionItem gridItem = lstZones.SelectedItem as ExpressionItem;
            if (gridItem != null)
            {
                Variable zone = gridItem.Variable;
                string expression = zone.FullName;

                // Null becomes empty, then one leading and one trailing quote are removed, so
                // "ABC" typed with quotes becomes ABC before it is wrapped in quotes again below.
                if (string.IsNullOrEmpty(StringValue))
                    StringValue = "";
                if (StringValue.StartsWith("\""))
                    StringValue = StringValue.Substring(1);
                if (StringValue.EndsWith("\""))
                    StringValue = StringValue.Substring(0, StringValue.Length - 1);

                // Unchecked match case means ignoreCase is true; string concatenation writes it as
                // True or False.
                bool ignoreCase = !cbxMatchCase.IsChecked.Value;

                ExpressionItem item = cbxStringOperator.SelectedItem as ExpressionItem;
                // Each branch wraps the zone name in a function call; for example Contains on
                // Zone.X with StringValue ABC, Substitutions 2 and match case off gives
                // Contains(Zone.X, "ABC", 2, True), while Substitutions 0 gives Contains(Zone.X,
                // "ABC", True).
                if (item.Code.Equals("Match"))
                    expression = "Match(" + expression + ", \"" + StringValue + "\")";
                else if (item.Code.Equals("!Match"))
                    expression = "!Match(" + expression + ", \"" + StringValue + "\")";
                else if (item.Code.Equals("Contains") && Substitutions < 1)
                    expression = "Contains(" + expression + ", \"" + StringValue + "\", " + ignoreCase + ")";
                else if (item.Code.Equals("Contains") && Substitutions > 0)
                    expression = "Contains(" + expression + ", \"" + StringValue + "\", " + Substitutions + ", " + ignoreCase + ")";
                else if (item.Code.Equals("!Contains") && Substitutions < 1)
                    expression = "!Contains(" + expression + ", \"" + StringValue + "\", " + ignoreCase + ")";
                else if (item.Code.Equals("!Contains") && Substitutions > 0)
                    expression = "!Contains(" + expression + ", \"" + StringValue + "\", " + Substitutions + ", " + ignoreCase + ")";
                else if (item.Code.Equals("IsNullOrEmpty"))
                    expression = "IsNullOrEmpty(" + expression + ")";
                else if (item.Code.Equals("!IsNullOrEmpty"))
                    expression = "(!IsNullOrEmpty(" + expression + "))";
                else
                {
                    // A case-sensitive comparison uses the operator as written, for example Zone.X
                    // < "5". A case-insensitive "==" or "!=" becomes Equals(..., true); ordering
                    // operators are always written as chosen.
                    if (cbxMatchCase.IsChecked.Value || (!item.Code.Equals("==") && !item.Code.Equals("!=")))
                        expression = expression + " " + item.Code + " \"" + StringValue + "\"";
                    else
                        expression = "Equals(" + expression + ",\"" + StringValue + "\", true)";

                    // "!=" is written as Zone.X != "A" when case-sensitive, or produced by negating
                    // the whole expression, !Equals(Zone.X,"A", true), when not.
                    if (item.Code.Equals("!=") && !cbxMatchCase.IsChecked.Value)
                        expression = "!" + expression;
                }

                // A fresh BooleanExpression replaces any condition left on the wizard by an
                // earlier pass.
                _wizard.Condition = new IPSxCore.Expression.BooleanExpression();
                _wizard.Condition.Expression = expression;
                if (_wizard.ExpressionBase != null)
                    _wizard.ExpressionBase.Expression = _wizard.Condition.Expression;

                // Only the definition matching the flow gets the delete-separator flag; other
                // flows leave both definitions untouched.
                if (_wizard.BatchDefinition != null && _wizard.Flow == WizardFlow.addBatchType)
                    _wizard.BatchDefinition.DeleteFirstPage = _deleteSeparator;
                if (_wizard.DocumentDefinition != null && _wizard.Flow == WizardFlow.addDocumentType)
                    _wizard.DocumentDefinition.DeleteFirstPage = _deleteSeparator;
                _wizard.ExpressionBase.Expression = _wizard.Condition.Expression;
            }
            return true;
        }
    }
}
