/*
 * Dialog for trying out a user function. ShowDialog builds a FunctionTypeDialog for the given
 * FunctionType, records it in Current and shows it inside a fixed-size ContentDialog. The test
 * button wraps the typed parameters into a Function.<name>(...) call and parses it with the
 * expression class that matches the function's declared type. It then evaluates the call with
 * every project variable set to an empty string. The outcome, a parse message or the exception
 * text goes into Result, whose setter raises PropertyChanged for the bound view.
 */
using IPSxServiceApi;
using System;
using System.Text;
using IPSxControls;
using System.Windows;
using System.Windows.Controls;
using IPSxCore;
using WPFLocalizeExtension.Engine;
using IPSxCore.Expression;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for FunctionTypeDialog.xaml
    /// </summary>
    public partial class FunctionTypeDialog : EditableControl
    {
        public FunctionType FunctionType { get; set; }

        public string Parameters { get; set; }

        /// <summary>
        /// Setting Result raises PropertyChanged, so the early returns in TestButton_Click still
        /// refresh the view.
        /// </summary>
        public string Result
        {
            get { return result; }
            set
            {
                result = value;
                OnPropertyChanged("Result");
            }
        }
        private string result = "";
        
        public FunctionTypeDialog(FunctionType functionType)
        {
            this.Parameters = "";
            this.FunctionType = functionType;
            this.DataContext = this;

            InitializeComponent();
        }

        /// <summary>
        /// Replaced on every ShowDialog call, so it refers to the most recently opened dialog.
        /// </summary>
        public static FunctionTypeDialog Current { get; private set; }

        private static ContentDialog dlg;

        public static bool? ShowDialog(FunctionType functionType, Window owner = null)
        {
            var resView = new FunctionTypeDialog(functionType);
            FunctionTypeDialog.Current = resView;

            // Without an owner the main application window is used; the window is fixed at 480 by
            // 320 and cannot be resized.
            dlg = new ContentDialog(resView,
                Babl.GetString("TestFunction"),
                ScrollBarVisibility.Auto,
                ScrollBarVisibility.Auto,
                false,
                true,
                true,
                false, 
                null, 
                true)
            {
                Owner = owner == null ? Application.Current.MainWindow : owner,
                ResizeMode = ResizeMode.NoResize,
                Width = 480,
                Height = 320,
                WindowStartupLocation = WindowStartupLocation.CenterScreen
            };

            // ShowDialog blocks until the window closes and returns its dialog result.
            return dlg.ShowDialog();
        }

        private void TestButton_Click(object sender, RoutedEventArgs e)
        {
            var project = IPSxServiceApi.Project.Current;

            // Each project variable is supplied with an empty value under its short name; when
            // several share a short name, only the first is added.
            var variables = new VariableCollection();
            foreach (var pageVariable in project.GetVariables())
            {
                if (!variables.ContainsKey(pageVariable.ShortName))
                {
                    variables.Add(pageVariable.ShortName, "");
                }
            }

            string parameter = "Function." + FunctionType.Name;

            // Parentheses are added only where missing. With name Sum, " 1, 2 " becomes
            // Function.Sum(1, 2), "(1, 2)" is used as is, and empty input gives Function.Sum().
            string p = Parameters.Trim();
            
            if (!p.StartsWith("("))
                parameter += "(";

            parameter += p;
            
            if (!p.EndsWith(")"))
                parameter += ")";

            try
            {
                // The declared type is compared ignoring case; a type other than boolean, integer,
                // datetime or string leaves Result empty.
                if (FunctionType.Type.Equals("boolean", StringComparison.InvariantCultureIgnoreCase))
                {
                    BooleanExpression exp = new BooleanExpression();
                    exp.Expression = parameter;

                    // A parse failure shows a localized message instead of evaluating.
                    if (!exp.Parse())
                    {
                        Result = Babl.GetString("InvalidBooleanExpression");
                        return;
                    }

                    Result = exp.Evaluate(variables, false).ToString();
                }
                else if (FunctionType.Type.Equals("integer", StringComparison.InvariantCultureIgnoreCase))
                {
                    IntegerExpression exp = new IntegerExpression();
                    exp.Expression = parameter;

                    if (!exp.Parse())
                    {
                        Result = Babl.GetString("InvalidIntExpression");
                        return;
                    }

                    Result = exp.Evaluate(variables, false).ToString();
                }
                else if (FunctionType.Type.Equals("datetime", StringComparison.InvariantCultureIgnoreCase))
                {
                    DateTimeExpression exp = new DateTimeExpression();
                    exp.Expression = parameter;

                    if (!exp.Parse())
                    {
                        Result = Babl.GetString("InvalidDateExpression");
                        return;
                    }

                    Result = exp.Evaluate(variables, false).ToString();
                }
                else if (FunctionType.Type.Equals("string", StringComparison.InvariantCultureIgnoreCase))
                {
                    StringExpression exp = new StringExpression();
                    exp.Expression = parameter;

                    if (!exp.Parse())
                    {
                        Result = Babl.GetString("InvalidStringExpression");
                        return;
                    }

                    // Here the evaluated value is cast to string rather than formatted with
                    // ToString.
                    Result = (string)exp.Evaluate(variables, false);
                }
                else
                    Result = "";
            }
            catch (Exception ex)
            {
                // Any exception during parsing or evaluation is shown in full, including its stack
                // trace, as the result.
                Result = ex.ToString();
            }

            OnPropertyChanged("Result");
        }
    }
}
