/*
 * Edits one batch definition. Assigning BatchDefinition fills the sample expressions for the
 * condition and naming editors, points the child editors at the definition, loads its counter from
 * the current project and publishes batch variables for expression previews. The Counter property
 * copies each change into the project variable "Batch.Counters[...]" and raises a change
 * notification for bindings. EndEdit writes the counter back to the core context, updates the
 * definition and saves the name field, so BatchDefinition must be assigned before it can do
 * anything.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace IPSxDesigner
{
	public partial class BatchDefinitionProperties : IPSxControls.EditableControl
	{
		// Using a DependencyProperty as the backing store for BatchDefinition.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty BatchDefinitionProperty =
			   DependencyProperty.Register(
					"BatchDefinition",
					typeof(IPSxServiceApi.BatchDefinition),
					typeof(BatchDefinitionProperties));

		public IPSxServiceApi.BatchDefinition BatchDefinition
		{
			get
			{
				return GetValue(BatchDefinitionProperty) as IPSxServiceApi.BatchDefinition;
			}
			set
			{
				SetValue(BatchDefinitionProperty, value);
				// A null definition is stored, but the child editors keep whatever they showed
				// before.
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
					Condition.Samples = IPSxControls.ExpressionExtension.AddExpressions(Condition.Samples, false,true,true);
					// Each sample is inserted at index 0, which reverses their order. With
					// ScanFromFiles, the "InputFile" sample is added first, so it ends up just
					// above the standard expressions and below the zone and page type samples.
					foreach (IPSxControls.ExpressionSample sam in samples)
						Condition.Samples.Insert(0, sam);

					// Going through the Counter setter also writes the value into the project
					// variable keyed by the definition's DisplayName.
					this.Counter = IPSxServiceApi.Project.Current.GetCounter(IPSxCore.ItemType.Batch, value.IndexingType.Name);



				}


				Condition.WizardObject = value;
				txtName.Object = value;
				Naming.Expression = value.IndexingType.Naming;
				Naming.WizardObject = value;
				
				Initialize(value.DisplayName);
			}
		}

		/// <summary>
		/// Fills the naming editor's samples and default, then sets the Batch.Type, Batch.Counter
		/// and Batch.Counters[name] variables those samples refer to. For the name "Invoice", the
		/// second sample reads Batch.Type + " " + Batch.Counters[Invoice].
		/// </summary>
		private void Initialize(String name)
		{
			ObservableCollection<IPSxControls.ExpressionSample> samples = new ObservableCollection<IPSxControls.ExpressionSample>()
			{
				new IPSxControls.ExpressionSample("", "Batch.Type + \" \" + Batch.Counter"),
				new IPSxControls.ExpressionSample("", "Batch.Type + \" \" + Batch.Counters[" + name + "]"),
				
			};
				Naming.Samples = null;
				Naming.Samples = IPSxControls.ExpressionExtension.AddExpressions(Naming.Samples, false, true, true, true);
				foreach (IPSxControls.ExpressionSample sam in samples)
					Naming.Samples.Insert(0, sam);

			Naming.DefaultValue = "Batch.Type + \" \" + Batch.Counter";

			// Variables are published only when a project is open; the samples above are set
			// either way.
			if (IPSxServiceApi.Project.Current == null)
				return;
			IPSxServiceApi.Project.Current.SetVariable("Batch.Type", name);
			IPSxServiceApi.Project.Current.SetVariable("Batch.Counter", IPSxServiceApi.Project.Current.BatchCounterValue);
			IPSxServiceApi.Project.Current.SetVariable("Batch.Counters[" + name + "]", IPSxServiceApi.Project.Current.GetCounter(IPSxCore.ItemType.Batch, name));

		}
		public BatchDefinitionProperties()
		{
			InitializeComponent();
			DataContext = this;
		}

		int _counter;
		public int Counter
		{
			get { return _counter; }
			set
			{
				IPSxServiceApi.Project.Current.SetVariable("Batch.Counters[" + BatchDefinition.DisplayName + "]", value);

				_counter = value;
				OnPropertyChanged("Counter");
			}
		}

		private void OnHideVariables(object sender, MouseButtonEventArgs e)
		{
			popVariables.IsOpen = false;
		}

		private void OnShowVariables(object sender, MouseButtonEventArgs e)
		{
			popVariables.DataContext = this;
			popVariables.IsOpen = true;
		}

		override public void EndEdit()
		{
			if (BatchDefinition == null)
				return;
			// The counter is stored under the indexing type's name, before Update and before the
			// name field is saved.
			if (IPSxCore.Core.Context != null)
				IPSxCore.Core.Context.SetCounter(IPSxCore.ItemType.Batch, BatchDefinition.IndexingType.Name, Counter);

			BatchDefinition.Update();

			txtName.ForceSave();
		}






	}
}
