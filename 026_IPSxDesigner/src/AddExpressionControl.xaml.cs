/*
 * Builds one step of an expression in the expression wizard. ExpressionOperator pairs a display
 * name with an operator and with the operand type that decides which kind of term expressions are
 * created. AddExpressionControl offers literal, variable and operator modes for the expression
 * node it receives. Each mode flag, selection change and Validate writes the choice into that node
 * through update, and Expression re-renders the wizard's whole ExpressionBase. Next then creates
 * empty terms for an operator, or asks the wizard for a further step for a variable backed by a
 * function.
 */
using System;
using System.Collections.ObjectModel;
using IPSxControls;
using IPSxCore.Expression;
using System.Windows.Controls;
using System.Windows;
using IPSxServiceApi;

namespace IPSxDesigner
{
	public class ExpressionOperator
	{
		/// <summary>
		/// This is the operand type, not the result type: under a Boolean expression, LessThan
		/// carries "Integer", so Next creates IntegerExpression terms for it.
		/// </summary>
		public string Type { get; private set; }
		public string DisplayName { get; private set; }
		public IPSxCore.Expression.Operators Operator { get; private set; }

		public ExpressionOperator(string type, string name, IPSxCore.Expression.Operators _operator)
		{
			Type = type;
			DisplayName = name;
			Operator = _operator;
		}
	}

	/// <summary>
	/// Interaction logic for AddExpressionControl.xaml
	/// </summary>
	public partial class AddExpressionControl : WizardPageControl
	{
		/// <summary>
		/// The node edited by this page; update and Next assign its Operator, Value, Variable and
		/// Terms directly.
		/// </summary>
		private ExpressionBase expression = null;
		private string type;

		public string Expression
		{
			get
			{
				return wizard != null ? wizard.ExpressionBase.ToString() : "<error>";
			}
		}

		/// <summary>
		/// The mode flags are independent of each other. update applies literal, then variable,
		/// then operator, so when several are true the last one applied sets Operator.
		/// </summary>
		private bool useLiteral = true;
		private bool useVariable = false;
		private bool useOperator = false;

		public bool UseLiteral
		{
			get { return useLiteral; }
			set
			{
				useLiteral = value;
				OnPropertyChanged("UseLiteral");
				refresh();
			}
		}

		public string Literal { get; set; }

		public bool UseVariable
		{
			get { return useVariable; }
			set
			{
				useVariable = value;
				OnPropertyChanged("UseVariable");
				refresh();
			}
		}

		public ObservableCollection<Variable> Variables { get; private set; }

		public bool UseOperator
		{
			get { return useOperator; }
			set
			{
				useOperator = value;
				OnPropertyChanged("UseOperator");
				refresh();
			}
		}

		public ObservableCollection<ExpressionOperator> Operators { get; private set; }

		private WizardControl wizard = null;

		public AddExpressionControl(WizardControl wizard, ExpressionBase expression, string type)
		{
			Operators = null;
			Variables = null;
			Literal = null;

			this.wizard = wizard;
			this.type = type;
			this.expression = expression;
			useLiteral = true;

			// Variables and Operators raise no change notification, so they are filled before
			// DataContext is set and the XAML bindings read them.
			initialize();

			DataContext = this;
			InitializeComponent();
			// Preselects the first entry, so the variable and operator modes start with a
			// selection whenever their list has items.
			if (cbxVariables.SelectedItem == null)
				cbxVariables.SelectedIndex = 0;
			if (cbxOperators.SelectedItem == null)
				cbxOperators.SelectedIndex = 0;
			refresh();
		}

		private void initialize()
		{
			// Without a current project, Variables stays null and the variable list has no items.
			if(Project.Current!=null)
			{
				Variables = new ObservableCollection<Variable>();
				foreach(Variable v in Project.Current.GetVariables(type))
				{
					Variables.Add(v);
				}
			}

			Operators = new ObservableCollection<ExpressionOperator>();
			// type is compared ignoring case and must not be null. A type other than Boolean,
			// Integer or String leaves Operators empty, so operator mode can't pass IsValid.
			if(type.Equals("Boolean", StringComparison.InvariantCultureIgnoreCase))
			{
				Operators.Add(new ExpressionOperator("Boolean","IsTrue", IPSxCore.Expression.Operators.IsTrue));
				Operators.Add(new ExpressionOperator("Boolean","IsFalse", IPSxCore.Expression.Operators.IsFalse));
				Operators.Add(new ExpressionOperator("Boolean","And", IPSxCore.Expression.Operators.And));
				Operators.Add(new ExpressionOperator("Boolean","Or", IPSxCore.Expression.Operators.Or));

				Operators.Add(new ExpressionOperator("Integer", "EqualsTo (integer)", IPSxCore.Expression.Operators.EqualsTo));
				Operators.Add(new ExpressionOperator("Integer", "LessThan", IPSxCore.Expression.Operators.LessThan));
				Operators.Add(new ExpressionOperator("Integer", "GreaterThan", IPSxCore.Expression.Operators.GreaterThan));

				Operators.Add(new ExpressionOperator("String", "EqualsTo (string)", IPSxCore.Expression.Operators.EqualsTo));
			}

			if(type.Equals("Integer", StringComparison.InvariantCultureIgnoreCase))
			{
				Operators.Add(new ExpressionOperator("Integer", "Add", IPSxCore.Expression.Operators.Add));
				Operators.Add(new ExpressionOperator("Integer", "Substract", IPSxCore.Expression.Operators.Substract));
				Operators.Add(new ExpressionOperator("Integer", "Multiply", IPSxCore.Expression.Operators.Multiply));
				Operators.Add(new ExpressionOperator("Integer", "Divide", IPSxCore.Expression.Operators.Divide));
			}

			if(type.Equals("String", StringComparison.InvariantCultureIgnoreCase))
			{
				Operators.Add(new ExpressionOperator("String", "Concat", IPSxCore.Expression.Operators.Concat));
			}
		}

		private void refresh()
		{
			update();
			OnPropertyChanged("Expression");
		}

		/// <summary>
		/// Returns the rendered wizard expression, or "&lt;error&gt;" without a wizard. When a mode
		/// has no selection, the node is left unchanged for that mode.
		/// </summary>
		private string update()
		{
			if (useLiteral)
			{
				expression.Operator = IPSxCore.Expression.Operators.Compare;
				expression.Value = Literal;
			}

			if (useVariable && cbxVariables.SelectedItem!=null)
			{
				expression.Operator = IPSxCore.Expression.Operators.Variable;
				expression.Variable = (Variable)cbxVariables.SelectedItem;
			}

			if(useOperator && cbxOperators.SelectedItem!=null)
			{
				ExpressionOperator op = (ExpressionOperator)cbxOperators.SelectedItem;
				expression.Operator = op.Operator;
			}

			return wizard != null ? wizard.ExpressionBase.ToString() : "<error>";
		}

		public override bool Next()
		{
			if(useOperator)
			{
				// Both terms are reset so that a term from an earlier operator choice doesn't
				// survive.
				expression.Terms[0] = null;
				expression.Terms[1] = null;

				ExpressionOperator op = (ExpressionOperator)cbxOperators.SelectedItem;
				expression.Operator = op.Operator;

				if (op.Type.Equals("Boolean", StringComparison.InvariantCultureIgnoreCase))
					expression.Terms[0] = new BooleanExpression();
				else if (op.Type.Equals("Integer", StringComparison.InvariantCultureIgnoreCase))
					expression.Terms[0] = new IntegerExpression();
				else if (op.Type.Equals("String", StringComparison.InvariantCultureIgnoreCase))
					expression.Terms[0] = new StringExpression();

				// Unary operators get only Terms[0]: IsTrue gives one BooleanExpression and a null
				// Terms[1], while LessThan gives two IntegerExpressions.
				if (op.Operator != IPSxCore.Expression.Operators.IsTrue && op.Operator != IPSxCore.Expression.Operators.IsFalse && op.Operator != IPSxCore.Expression.Operators.IsEmpty)
				{
					if (op.Type.Equals("Boolean", StringComparison.InvariantCultureIgnoreCase))
						expression.Terms[1] = new BooleanExpression();
					else if (op.Type.Equals("Integer", StringComparison.InvariantCultureIgnoreCase))
						expression.Terms[1] = new IntegerExpression();
					else if (op.Type.Equals("String", StringComparison.InvariantCultureIgnoreCase))
						expression.Terms[1] = new StringExpression();
				}

				wizard.AddExpression(
				    expression.Terms[0],
				    expression.Terms[1],
				    op.Type);
			}

			if(useVariable)
			{
				Variable v = (Variable)cbxVariables.SelectedItem;
				// Only a variable backed by a function with parameters gets another wizard step;
				// IsValid has already required a selection in this mode.
				if(v.Function!=null && v.Function.Parameters.Count>0)
					wizard.AddExpression(v);
			}

			return true;
		}

		public override bool IsValid()
		{
			// Variable mode is checked first. Literal mode is always valid, even when Literal is
			// null.
			if(useVariable)
				return cbxVariables.SelectedItem!=null;
			else if(useOperator)
				return cbxOperators.SelectedItem!=null;
		    return true;
		}

		public override bool Validate()
		{
			if (Project.Current == null)
				return false;
			
			// Applies the current mode and selection to the node, as the mode setters and
			// selection handlers also do through refresh.
			update();
			return true;
		}

		private void cbxVariables_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
		{
			refresh();
		}

		private void cbxOperators_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
		{
			refresh();
		}
	}
}
