/*
 * Asks the user to name and type a new batch or document folder. The static ShowDialog builds the
 * control and wraps it in a fixed-size ContentDialog. It stores the dialog, parent node and type
 * name in static fields that IsValid and validateName read later, so these checks work for one
 * dialog at a time. The constructor proposes a name from the folder's field variables, renames the
 * node to it and records it as oldName. IsValid checks the typed name when the user confirms, and
 * EndEdit applies the chosen type, the rename and the start-scan choice.
 */
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace IPSxControls
{
	/// <summary>
	/// Interaction logic for CreateFolderControl.xaml
	/// </summary>
	public partial class CreateFolderControl : EditableControl
	{
		public VariableCollection Variables;

		public static readonly DependencyProperty NameProperty = DependencyProperty.Register(
			"Name",
			typeof(string),
			typeof(CreateFolderControl));

		public string Name { get => (string)GetValue(NameProperty); set => SetValue(NameProperty, value); }

		public CreateFolderControl() :this(null, null)
        {

        }

		public CreateFolderControl(Folder folder,VariableCollection variables)
		{
			DataContext = this;
			InitializeComponent();
            Variables = variables;
            IndexingTypeCollection types = null;
            // Field values are copied into the variables as "TypeName.FieldName" so GetName can
            // build a name from them.
            if (folder != null) {
                if (variables != null)
                    foreach (Field field in folder.Fields) variables[folder.TypeName + "." + field.Name] = field.Value;

                if (folder.Type == ItemType.Batch)
                {
                    // With exactly one batch type, the type picker is hidden and types stays null,
                    // so the combo box gets no items.
                    if (Project.Current != null && Project.Current.Batches.Count == 1)
                    {
                        lblTypes.Visibility = Visibility.Hidden;
                        cbxTypes.Visibility = Visibility.Hidden;
                    }
                    else
                        types = TypesContext.BatchTypes;
                    Name = Core.Context.GetName(folder.Type, Variables);
                }
                else if (folder.Type == ItemType.Document)
                {
                    if (Project.Current != null && Project.Current.Documents.Count == 1)
                    {
                        cbxTypes.Visibility = Visibility.Hidden;
                        lblTypes.Visibility = Visibility.Hidden;
                    }
                    else
                        types = TypesContext.DocumentTypes;
                    Name = Core.Context.GetName(folder.Type, Variables);
                }
                // A leading "default" type is left out when other types exist. For types Default,
                // Invoice and Receipt the list shows Invoice and Receipt; with Default alone, it
                // is kept.
                if (types != null && types.Count > 1 && types[0].HasName("default", StringComparison.InvariantCultureIgnoreCase))
                    cbxTypes.ItemsSource = Enumerable.Skip(types, 1);
                else
                    cbxTypes.ItemsSource = types;
                // Folder is assigned after the rename because its setter calls Update, which
                // selects the folder's type and reloads Name from the node's LongName. oldName
                // then holds that value.
                folder.Node.Rename(Name, true, true);
                Folder = folder;
                oldName = Name;
            }
			Current = this;
			txtName.Focus();
			txtName.SelectAll();
			// Project.Current is null-checked here, as in the type-list branches
			// above.
			chkStartScan.IsChecked = Project.Current != null && Project.Current.IsStartScanAtCreationEnabled && _startScanning;
		}

		Folder folder;
		public Folder Folder
		{
			get
			{
				return folder;
			}
			set
			{
				// Reassigning the same folder skips Update, and Update ignores null, so clearing
				// Folder in EndEdit leaves the controls unchanged.
				if(folder == value)
					return;
				folder = value;
				Update(folder);
			}
		}

		public bool IsStartScanAtCreationEnabled => chkStartScan.IsChecked.Value;

		public static CreateFolderControl Current { get; private set; }

		void Update(Folder folder)
		{
			if(folder == null)
				return;

			cbxTypes.SelectedItem = folder.IndexingType;
			// If the folder's type is not among the items, the first item is selected instead.
			if(cbxTypes.SelectedIndex < 0)
				cbxTypes.SelectedIndex = 0;

            Name = folder.Node.LongName;
		}

		/// <summary>
		/// This field is static, so the start-scan choice from the last dialog carries over to the
		/// next new control.
		/// </summary>
		static bool _startScanning = true;
		string oldName;

		public bool ShowRename
		{
			get
			{
				return SystemVariables.ShowRename;
			}
		}

		static string type = null;
		static ContentDialog dlg;
		static Node parent;

		public static bool? ShowDialog(Folder folder,Window owner = null,string title = null,string description = null, WindowStartupLocation location = WindowStartupLocation.CenterOwner,Node parent = null,VariableCollection variables=null)
		{
			if(owner == null)
				owner = Application.Current.MainWindow;
			CreateFolderControl.parent = parent;
			type = folder.TypeName;
			if(string.IsNullOrEmpty(title))
				title = WPFLocalizeExtension.Engine.Babl.GetString("Create") + " " + type;

			if(string.IsNullOrEmpty(description))
				description = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("EnterTypeName"),type);

			CreateFolderControl control = new CreateFolderControl(folder,variables);


			
			ContentDialog dlg = new ContentDialog(control,title,System.Windows.Controls.ScrollBarVisibility.Auto,System.Windows.Controls.ScrollBarVisibility.Auto);


			dlg.Owner = owner;
			dlg.UserIcon = Application.Current.TryFindResource("DocumentImage") as System.Windows.Media.ImageSource;
			dlg.WindowStartupLocation = location;
			dlg.Description = null;
			dlg.Width = 355;
			dlg.Height = 240;
			dlg.ResizeMode = ResizeMode.NoResize;
            CreateFolderControl.dlg = dlg;
			control.Variables = variables;
			// For batches the start-scan box is shown. If any capture activity of the managed
			// project is not both manual and authorized, the box is unchecked and disabled.
			if(folder.Type == ItemType.Batch)
			{
				control.chkStartScan.Visibility = Visibility.Visible;
				ManagedProject mp = ManagedProjectServiceFacade.ManagedProject;
				if(mp != null)
				{
					mp.UpdateActivitiesFromService();
					foreach(Activity a in mp.Activities)
					{
						bool ok = a.IsManual && a.IsAuthorized;
						if(a.IsCapture)
						{
							if(!ok)
							{
								control.chkStartScan.IsChecked = false;
								control.chkStartScan.IsEnabled = false;
							}
						}
					}
				}

			}
			else
				control.chkStartScan.Visibility = Visibility.Hidden;

			// The whole control is disabled unless the EditLogical feature is activated.
			control.IsEnabled = Feature.IsActivated(FeatureType.EditLogical);

			return dlg.ShowDialog();
		}

        override public void BeginEdit()
        {
            txtName.Focus();
            txtName.SelectAll();
        }

        override public void EndEdit()
		{
			 IndexingType indexingType = cbxTypes.SelectedItem as IndexingType;
			ItemWithFields folder = Folder;
			// SetKind runs only when a type is selected and a folder is set.
			if(indexingType != null && folder != null)
			{
				folder.SetKind(indexingType.Name);
			}


			if (Folder != null && Folder.Node != null && Folder.Node.Name != Name)
			{
				Folder.Node.Rename(Name, false, true);
			}
			parent = null;
			bool? temp = chkStartScan.IsChecked;
			// This evaluates to true only when the box is checked; unchecked and null both give
			// false.
			_startScanning = true == temp ? temp.HasValue : false;

			Folder = null;
		}


		override public bool CanCancel()
		{
			return true;
		}

		public override bool IsValid()
		{
			// The typed text is copied into Name first, so validation sees what is in the text
			// box.
			Name = txtName.Text;

			bool b = true;
			string error = validateName();
			if (!string.IsNullOrEmpty(error))
			{
				dlg.Description = error;
				b = false;
			}
			else
				dlg.Description = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("EnterTypeName"), type);


			return b;
		}

		string validateName()
		{
			string n = null;
			// An unchanged name is accepted without checks, including the name proposed at
			// construction.
			if (Name == oldName) return null;
			string error = null;


			if (string.IsNullOrWhiteSpace(Name))
				return string.IsNullOrEmpty(Name) ? "The name is empty" : "The name contains only spaces";

			// The name is parsed as a path. If its Name part differs from the input, the input is
			// reported as containing invalid characters.
			PhysicalPath path = new PhysicalPath(Name);
			n = path.Name;

			Node existing = null;


			// Siblings are looked up under the parent passed to ShowDialog, or otherwise under the
			// node's real parent.
			if (parent != null)
				existing = parent.TryGetChild(n);
			else if (Folder?.Node?.RealParent != null)
				existing = Folder.Node.RealParent.TryGetChild(n);

			// A sibling with the same name counts as a conflict only when it is not the folder's
			// own node.
			if (existing != null && Folder != null && !ReferenceEquals(existing, Folder.Node))
			{
				n = Folder.Node.GetIdentifier(n);
				error = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("ErrNodeExists"), Folder.Node.TypeName);
			}
			else if (n != Name)
			{
				error = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("ErrNameInvalidCharacters"));
			}
			return error;
		}

		private void cbxTypes_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{

			// Picking another type regenerates the proposed name from the variables and the type's
			// display name. Whether the document or the batch kind is used depends on the folder's
			// class.
			if (Variables != null)
			{
				IndexingType type = cbxTypes.SelectedItem as IndexingType;
				if (type != null)
				{
					if (Folder is Document)
						Name = Core.Context.GetName(ItemType.Document, Variables, type.DisplayName);
					else
						Name = Core.Context.GetName(ItemType.Batch, Variables, type.DisplayName);

				}

			}

		}

	}
}
