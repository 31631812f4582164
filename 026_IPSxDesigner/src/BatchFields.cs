/*
 * Edits the fields of one batch definition together with its condition and naming expressions.
 * When a project is open, assigning BatchDefinition fills the condition samples. It then points
 * the condition, naming and field editors at the definition and publishes the batch variables used
 * by the naming samples. BeginEdit passes editing on to the field list, and EndEdit calls Update
 * on the definition if one is assigned.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;

namespace IPSxDesigner
{
	/// <summary>
	/// Interaction logic for BatchFields.xaml
	/// </summary>
	public partial class BatchFields : IPSxControls.EditableControl
	{
		// Using a DependencyProperty as the backing store for BatchDefinition.  This enables animation, styling, binding, etc...

		public static readonly DependencyProperty BatchDefinitionProperty =
			   DependencyProperty.Register(
					"BatchDefinition",
					typeof(IPSxServiceApi.BatchDefinition),
					typeof(BatchFields));

		public IPSxServiceApi.BatchDefinition BatchDefinition
		{
			get
			{
				return GetValue(BatchDefinitionProperty) as IPSxServiceApi.BatchDefinition;
			}
			set
			{
				SetValue(BatchDefinitionProperty, value);
				if (value == null)
					return;
				if (IPSxServiceApi.Project.Current != null)
				{
					ObservableCollection<IPSxControls.ExpressionSample> samples = new ObservableCollection<IPSxControls.ExpressionSample>();
					if (IPSxServiceApi.Project.Current.ScanFromFiles)
						samples.Add(new IPSxControls.ExpressionSample("InputFile", "Input.PageIndex == 1"));
					ExpressionControlEx.AddZones(ref samples);
					ExpressionControlEx.AddPageTypes(ref samples);
					Condition.Samples = null;
					Condition.Samples = IPSxControls.ExpressionExtension.AddExpressions(Condition.Samples, false, true, true);
					// Inserting each sample at index 0 reverses their order, so samples added
					// last, such as page types, end up first.
					foreach (IPSxControls.ExpressionSample sam in samples)
						Condition.Samples.Insert(0, sam);
				}


				Condition.WizardObject = value;
				Naming.Expression = value.IndexingType.Naming;
				Naming.WizardObject = value;
				// The field editor receives the definition's Fields collection itself.
				Fields.Fields = value.Fields;
				Initialize(value.DisplayName);
			}
		}

		/// <summary>
		/// Builds two naming samples, inserted in reverse so the Batch.Counters[name] form is
		/// listed first, and sets the default naming expression. It then sets Batch.Type,
		/// Batch.Counter and Batch.Counters[name] on the current project so previews can evaluate
		/// them.
		/// </summary>
		private void Initialize(String name)
		{
			ObservableCollection<IPSxControls.ExpressionSample> samples = new ObservableCollection<IPSxControls.ExpressionSample>()
			{
				new IPSxControls.ExpressionSample("", "Batch.Type + \" \" + Batch.Counter"),
				new IPSxControls.ExpressionSample("", "Batch.Type + \" \" + Batch.Counters[" + name + "]")
				
			};
			// Clearing the samples first means AddExpressions receives null rather than the list
			// of a previously shown definition.
			Naming.Samples = null;
			Naming.Samples = IPSxControls.ExpressionExtension.AddExpressions(Naming.Samples, false, true, true, true);
			foreach (IPSxControls.ExpressionSample sam in samples)
				Naming.Samples.Insert(0, sam);

			Naming.DefaultValue = "Batch.Type + \" \" + Batch.Counter";

			IPSxServiceApi.Project.Current.SetVariable("Batch.Type", name);
			IPSxServiceApi.Project.Current.SetVariable("Batch.Counter", IPSxServiceApi.Project.Current.BatchCounterValue);
			IPSxServiceApi.Project.Current.SetVariable("Batch.Counters[" + name + "]", IPSxServiceApi.Project.Current.GetCounter(IPSxCore.ItemType.Batch, name));

		}
		public BatchFields()
		{
			InitializeComponent();
			DataContext = this;
		}

		override public void BeginEdit()
		{
			Fields.BeginEdit();
		}

		override public void EndEdit()
		{
			if (BatchDefinition != null)
				BatchDefinition.Update();
		}

	}
}
