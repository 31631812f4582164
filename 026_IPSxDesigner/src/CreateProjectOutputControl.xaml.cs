/*
 * Wizard page where the user picks an output format and destination for a new project, and which
 * then builds the project's output type, batch and document definitions from that choice. The
 * constructor fills the format and destination lists. For one assembly name it also hides the
 * destination list and shows a folder connector's own settings editor in its place. Next copies
 * the selection into the wizard's output type and summary items. Validate goes further: it sets
 * the file name and condition, looks up or creates operation settings, and for non-invoice
 * projects turns Field elements from the destination's serialized settings into document fields.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Xml;
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxPlugin;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
	public partial class CreateProjectOutputControl : WizardPageControl
	{
		/// <summary>
		/// Wizard that owns this page; Next and Validate read and write its OutputType, summary
		/// items and batch and document definitions.
		/// </summary>
		private readonly WizardControl _wizard;

		public Project Project { get; set; }

		public ObservableCollection<OutputFormat> Formats { get; private set; }

		public ObservableCollection<OutputDestination> Destinations { get; private set; }

		public CreateProjectOutputControl(WizardControl wizard)
		{
			// Every known destination except the one whose id is BOF (compared ignoring case) is
			// offered in the list.
			this.Destinations = new ObservableCollection<OutputDestination>(OutputDestination.AllDestinations.Where(d => !d.Id.Equals("BOF", StringComparison.InvariantCultureIgnoreCase)));
			// The AllFormats collection itself is bound here, not a copy of it.
			this.Formats = OutputFormat.AllFormats;
			_wizard = wizard;
			this.Project = wizard.Project;
			// The page binds to itself, so XAML bindings see Formats, Destinations and Project.
			this.DataContext = this;
			InitializeComponent();

			// Defaults to the first format. For a project that is not wizard based, the wizard's
			// existing format is re-selected by id if it is in the list; otherwise the default
			// stays.
			cbxFormats.SelectedIndex = 0;
			if (!Project.Current.WizardBased)
			{
				if (_wizard.OutputType != null && _wizard.OutputType.Format != null)
				{
					var format = Formats.FirstOrDefault(f => f.Id == _wizard.OutputType.Format.Id);
					if (format != null)
						cbxFormats.SelectedItem = format;
				}
			}

			// Index 1 preselects the second entry of the filtered destination list.
			lstDestinations.SelectedIndex = 1;
			// For this one assembly name the destination is a folder copy connector. If its
			// factory is not found, the rest of the setup is skipped and the normal list remains.
			if (SystemVariables.AssemblyName == "VelvaNia File")
			{
				var folderFactory = PluginManager.GetFactory("ConnectorCopyFile");
				if (folderFactory == null)
					return;

				OutputDestination destination;
				// The wizard's first existing destination is reused so its settings carry over;
				// otherwise a new Folders destination with fresh connector settings is added to
				// the output type.
				if (wizard.OutputType.Destinations.Count > 0)
				{
					destination = wizard.OutputType.Destinations[0];
				}
				else
				{
					destination = new OutputDestination("Folders", "Folders")
					{
						Settings = folderFactory.CreateSettings(),
					};
					wizard.OutputType.AddDestination(destination);
				}

				// The connector builds its editor over destination.Settings, so that editor works
				// on the destination already held by the output type; with no editor the list
				// stays visible.
				var ctlFolder = folderFactory.CreateUserInterface(destination.Settings, null);
				if (null == ctlFolder)
					return;

				// Hiding the list matters later, because Next only replaces destinations while
				// lstDestinations is visible.
				lblDestinations.Visibility = lstDestinations.Visibility = System.Windows.Visibility.Hidden;
				ctlDestination.Visibility = System.Windows.Visibility.Visible;
				ctlDestination.Children.Add(ctlFolder);
			}
		}

		/// <summary>
		/// Double-clicking advances the wizard the same way as pressing Next.
		/// </summary>
		private void OnMouseDoubleClick(object sender, System.Windows.RoutedEventArgs e)
		{
			if (_wizard != null)
			{
				_wizard.OnNext();
			}
		}

		/// <summary>
		/// Always returns true, so this method never blocks leaving the page. With no selected
		/// destination only the format is stored, and the summary is left untouched.
		/// </summary>
		public override bool Next()
		{
			_wizard.OutputType.Format = cbxFormats.SelectedItem as OutputFormat;
			var dest = lstDestinations.SelectedItem as OutputDestination;
			if (dest == null)
				return true;

			// When the folder editor replaced the list, the destination set up in the constructor
			// is kept instead of the list selection.
			if (lstDestinations.Visibility == System.Windows.Visibility.Visible)
			{
				_wizard.OutputType.ClearDestinations();
				_wizard.OutputType.AddDestination(dest);
			}
			if (_wizard.FindSummaryItem("OutputFormat") != null)
			{
				_wizard.FindSummaryItem("OutputFormat").Values.Clear();
				_wizard.FindSummaryItem("OutputFormat").Values.Add(_wizard.OutputType.Format.DisplayName);
			}

			if (_wizard.FindSummaryItem("OutputDestination") != null)
			{
				_wizard.FindSummaryItem("OutputDestination").Values.Clear();
				_wizard.FindSummaryItem("OutputDestination").Values.Add(dest.DisplayName);
			}

			// In folder mode AddOutputTypeDestination is skipped.
			if (SystemVariables.AssemblyName == "VelvaNia File")
				return true;

			_wizard.AddOutputTypeDestination(dest, true, true);
			return true;
		}

		/// <summary>
		/// Builds a read-only field whose value comes from the given formula text; overwrite goes
		/// to the descriptor's Overwrite flag.
		/// </summary>
		private FieldDescriptor AddField(string name,string value, bool overwrite = false)
		{
			return new FieldDescriptor(name, _wizard.Culture, null)
			{
				Formula = new StringExpression(value),
				Overwrite = overwrite,
				IsReadOnly = true
			};
		}

		/// <summary>
		/// Inserts four imprint fields at positions 0 to 3, ahead of any existing fields, which
		/// shift down by four.
		/// </summary>
		private void AddFields(FieldDescriptorCollection fields)
		{
			fields.Insert(0, AddField("ID", "Batch.Counter",true));
			fields.Insert(1, AddField("Date", "String(Now, \"MM/dd/yyyy\")",false));
			fields.Insert(2, AddField("Time", "String(Now, \"HH:mm\")",false));
			fields.Insert(3, AddField("User", "System.WindowsUserName", false));
		}


		/// <summary>
		/// Returns false only when the wizard, its output type or the selected format is missing;
		/// otherwise it updates the project definitions and returns true.
		/// </summary>
		public override bool Validate()
		{
			if (_wizard == null || _wizard.OutputType == null)
				return false;
			_wizard.OutputType.Format = cbxFormats.SelectedItem as OutputFormat;
			if (_wizard.OutputType.Format == null)
				return false;

			var destination = lstDestinations.SelectedItem as OutputDestination;
			// Image formats get a file name built from the document name and the image index, so
			// each image of a document is named by its index.
			if (_wizard.OutputType.Format.Id == "tif" || _wizard.OutputType.Format.Id == "png" || _wizard.OutputType.Format.Id == "jpg" || _wizard.OutputType.Format.Id == "bmp")
				_wizard.OutputType.Filename = new StringExpression("Document.Name + \" \" + Image.Index");

			// Invoice projects output only the image flagged as best; other projects get an empty
			// condition.
			_wizard.OutputType.Condition = Project.Current.Invoice ? new BooleanExpression("Image.IsBest") : new BooleanExpression();
			// The list's selected destination becomes the output type's only destination, and the
			// output type is attached to the project's output types.
			_wizard.OutputType.ClearDestinations();
			_wizard.OutputType.AddDestination(destination);
			_wizard.OutputType.Parent = _wizard.Project.OutputTypes;

			// Everything below runs only when a destination is selected.
			if (destination != null)
			{

				// Convert destination.Settings to XML.
				var outStringWriter = new StringWriter();
				XmlWriter xWriter = null;
				try
				{
					// The settings are wrapped in a Settings root element; the parser below reads
					// its target attribute and the nested Field elements from this text.
					var xSettings = WizardControl.XmlWriterSettings;
					xWriter = XmlWriter.Create(outStringWriter, xSettings);
					xWriter.WriteStartElement("Settings");
					destination.Settings.Write(xWriter);
					xWriter.WriteEndElement();
				}
				finally
				{
					if (xWriter != null)
						xWriter.Dispose();
				}
				// The builder is taken before the writer is closed; its text is read later through
				// sb.
				var sb = outStringWriter.GetStringBuilder();
				outStringWriter.Flush();
				outStringWriter.Close();

				// Create Operation Stack and Data Extraction.
				var readerSettings = new XmlReaderSettings();

				// The first operation-stack entry in Project.Operations is reused. Only if none
				// exists is one created from the ImageProcessing factory and attached by setting
				// its Parent.
				OperationStackSettings opSettings = null;
				foreach (var setting in Project.Operations)
				{
					if (setting is OperationStackSettings)
					{
						opSettings = setting as OperationStackSettings;
						break;
					}
				}

				if (opSettings == null)
				{
					var factory = PluginManager.GetFactory("ImageProcessing");
					opSettings = factory.CreateSettings() as OperationStackSettings;
					if (opSettings != null)
						opSettings.Parent = Project.Operations;
				}

				// Same lookup as above for extraction settings, created from the ExtractData
				// factory when absent.
				ExtractSettings dataExtractionStackSettings = null;
				foreach (var setting in Project.Operations)
				{
					if (setting is ExtractSettings)
					{
						dataExtractionStackSettings = setting as ExtractSettings;
						break;
					}
				}

				if (dataExtractionStackSettings == null)
				{
					var factory = PluginManager.GetFactory("ExtractData");
					dataExtractionStackSettings = factory.CreateSettings() as ExtractSettings;
					dataExtractionStackSettings.Parent = Project.Operations;
				}


				// Add/Update Imprint fields to Batch and Document.
				if (SystemVariables.AssemblyName == "IPSxForJalnevo")
					_wizard.Project.IsResetDocumentCounterOnNewBatch = false;

				// Existing wizard definitions are reused, otherwise new ones are created. Both are
				// marked default and given the fixed names Batch and Document, which the renaming
				// at the end relies on.
				var batch = _wizard.BatchDefinition ?? new BatchDefinition(null, null);
				batch.IsDefault = true;
				batch.DisplayName = "Batch";

				if (SystemVariables.AssemblyName == "IPSxForJalnevo")
					AddFields(batch.Fields);
				// A definition needs at least one field, so a single localized Field1 is added
				// when it has none.
				if (batch.Fields.Count < 1)
					batch.Fields.Add(new FieldDescriptor(Babl.GetString("Field") + @"1", _wizard.Culture, null));

				// Parent is set only when missing, so a definition already in the project is not
				// attached again.
				if (batch.Parent == null)
					batch.Parent = Project.Batches;
				var document = _wizard.DocumentDefinition ?? new DocumentDefinition();
				document.IsDefault = true;
				document.DisplayName = "Document";

				if (SystemVariables.AssemblyName == "IPSxForJalnevo")
					AddFields(document.Fields);
				if (document.Fields.Count < 1)
					document.Fields.Add(new FieldDescriptor(Babl.GetString("Field") + @"1", _wizard.Culture, null));
				if (document.Parent == null)
					document.Parent = Project.Documents;

				// Only non-invoice projects import fields from the destination's settings XML.
				if (Project.Invoice == false)
				{
					string target = null;
					var reader = new StringReader(sb.ToString());
					using (var xReader = XmlReader.Create(reader, readerSettings))
					{
						// The first flag clears the document's existing fields just before the
						// first imported field is added. Existing fields are replaced only if at
						// least one Field yields a descriptor.
						var first = true;
						while (xReader.Read())
						{
							if (xReader.NodeType == XmlNodeType.Element)
							{
								// Add More Fields.
								if (xReader.Name.Equals("Settings", StringComparison.InvariantCultureIgnoreCase))
								{
									// The target attribute decides later whether group prefixes in
									// field names are honoured.
									target = xReader.GetAttribute("target");
								}
								else if (xReader.Name.Equals("Field", StringComparison.InvariantCultureIgnoreCase))
								{
									// Field properties may come as attributes or as child
									// elements; child elements read afterwards override the
									// attributes.
									var fname = xReader.GetAttribute("name");
									var ftype = xReader.GetAttribute("type");
									var flink = xReader.GetAttribute("link");
									var fprov = xReader.GetAttribute("provider");
									var freqd = xReader.GetAttribute("required");
									var fmult = xReader.GetAttribute("multiple");

									// Children are read until the reader climbs back to the
									// Field's depth. ReadElementContentAsString already moves past
									// each known child, so only other nodes need an explicit Read.
									var depth = xReader.Depth;
									if (!xReader.IsEmptyElement)
										xReader.Read();
									while (xReader.Depth > depth)
									{
										if (xReader.NodeType == XmlNodeType.Element)
										{
											if (xReader.Name.Equals("name", StringComparison.InvariantCultureIgnoreCase))
												fname = xReader.ReadElementContentAsString();
											else if (xReader.Name.Equals("type", StringComparison.InvariantCultureIgnoreCase))
												ftype = xReader.ReadElementContentAsString();
											else if (xReader.Name.Equals("link", StringComparison.InvariantCultureIgnoreCase))
												flink = xReader.ReadElementContentAsString();
											else if (xReader.Name.Equals("provider", StringComparison.InvariantCultureIgnoreCase))
												fprov = xReader.ReadElementContentAsString();
											else if (xReader.Name.Equals("required", StringComparison.InvariantCultureIgnoreCase))
												freqd = xReader.ReadElementContentAsString();
											else if (xReader.Name.Equals("multiple", StringComparison.InvariantCultureIgnoreCase))
												fmult = xReader.ReadElementContentAsString();
											else if (!xReader.Read())
												break;
										}
										else if (!xReader.Read())
											break;
									}

									// If groups
									string root = null;
									// With the one matching target, a name like Invoice#Number
									// becomes field Number under group Invoice. A # at index 0, or
									// any other target, keeps the name whole.
									var idx = fname.IndexOf('#');
									if (idx > 0 && null != target && target.Equals("DrareNo.Therefore.dll", StringComparison.InvariantCultureIgnoreCase))
									{
										root = fname.Substring(0, idx);
										fname = fname.Substring(idx + 1);
									}

									// The label keeps the original text, while the name drops
									// spaces and maps + - * / ( ) to underscores; for example, Net
									// Amount (EUR) becomes NetAmount_EUR_.
									var label = fname;

									fname = fname.Replace(" ", "");
									fname = fname.Replace("+", "_");
									fname = fname.Replace("-", "_");
									fname = fname.Replace("*", "_");
									fname = fname.Replace("/", "_");
									fname = fname.Replace("(", "_");
									fname = fname.Replace(")", "_");

									FieldDescriptor field = null;
									// List fields take values from the provider, with the link
									// appended after a $ when present (provider P and link L give
									// P$L). Their values are read-only, and multi-value follows
									// the multiple flag. Unknown types give no field and are
									// skipped.
									if (ftype.Equals("list", StringComparison.InvariantCultureIgnoreCase))
									{
										field = new FieldDescriptor(fname, null) { ValuesProviderParameter = string.IsNullOrEmpty(flink) ? fprov : fprov + "$" + flink };
										if (fmult.Equals("true", StringComparison.InvariantCultureIgnoreCase))
											field.IsMultiValues = true;
										field.IsReadOnlyValues = true;
									}
									else if (ftype.Equals("number", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Number, null);
									else if (ftype.Equals("float", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Number, null);
									else if (ftype.Equals("integer", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Integer, null);
									else if (ftype.Equals("money", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Currency, null);
									else if (ftype.Equals("currency", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Currency, null);
									else if (ftype.Equals("date", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.DateTime, null);
									else if (ftype.Equals("datetime", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.DateTime, null);
									else if (ftype.Equals("text", StringComparison.InvariantCultureIgnoreCase)
										|| ftype.Equals("vchar", StringComparison.InvariantCultureIgnoreCase)
										|| ftype.Equals("string", StringComparison.InvariantCultureIgnoreCase))
									{
										field = new FieldDescriptor(fname, null);
										if (fmult.Equals("true", StringComparison.InvariantCultureIgnoreCase))
											field.IsMultiValues = true;
									}
									else if (ftype.Equals("boolean", StringComparison.InvariantCultureIgnoreCase))
										field = new FieldDescriptor(fname, Types.Boolean, null);

									if (field != null)
									{
										field.Label = label;
										field.Culture = new Culture(_wizard.Project.Culture.Code);
										// Required fields get a condition that fails on an empty
										// value.
										if (freqd.Equals("true", StringComparison.InvariantCultureIgnoreCase))
											field.Condition = new BooleanExpression("!IsNullOrEmpty(Field)");

										if (first)
											document.Fields.Clear();

										// Group parents are matched by cleaned name among the
										// document fields and created as push-button fields on
										// first use, so fields with the same prefix share one
										// parent.
										if (null != root)
										{
											label = root;

											root = root.Replace(" ", "");
											root = root.Replace("+", "_");
											root = root.Replace("-", "_");
											root = root.Replace("*", "_");
											root = root.Replace("/", "_");
											root = root.Replace("(", "_");
											root = root.Replace(")", "_");

											var parent = document.Fields.FirstOrDefault(f => f.Name == root);
											if (null == parent)
											{
												parent = new FieldDescriptor(root, null) { Type = new IPSxCore.Type(BaseType.PushButton), Label = label };
												document.Fields.Add(parent);
											}
											parent.Add(field);
										}
										else
											document.Fields.Add(field);

										first = false;
									}
								}
							}
						}
					}
				}

				// Each definition is renamed to its localized default name, and Project.Refactor
				// receives the fixed name and the localized name.
				var oldName = Babl.GetString("Batch");
				var newName = batch.DisplayName;
				batch.DisplayName = oldName;
				_wizard.Project.Refactor(newName, oldName);

				oldName = Babl.GetString("Document");
				newName = document.DisplayName;
				document.DisplayName = oldName;
				_wizard.Project.Refactor(newName, oldName);
			}
			return true;
		}
	}
}
