/*
 * Loads a project definition from the XML Project element into this object, then brings older
 * files up to version 7 and fills in missing parameters. Read first takes the root attributes,
 * then walks the child elements and hands each known section to its collection's own Read. It then
 * reconciles input types, output formats and destinations with the global lists. Next it copies
 * parameter values into the shared SystemVariables state and prunes the Samples folder of files no
 * image definition names. SetIndexingTypes publishes the indexing types of pages, batches and
 * documents to TypesContext, and TakeFootprint stores hashes of two Write outputs.
 */
using System;
using System.Xml;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;

using WPFLocalizeExtension.Engine;

using IPSxCore;

namespace IPSxServiceApi
{
	public partial class Project : HierarchicalData, IContext, INotifyPropertyChanged
	{
		/// <summary>
		/// With isReadingRefences false only the root attributes, Images and Description are read,
		/// and the method returns before the upgrade, parameter and cleanup steps; the culture
		/// attribute is also skipped.
		/// </summary>
		public void Read(XmlReader xml, bool isReadingRefences = true)
		{
			// When no FilePath is set yet, it comes from the reader's BaseURI. An empty BaseURI
			// makes new Uri throw; that is logged, FilePath stays empty and DisplayName is left
			// unset.
			if (string.IsNullOrEmpty(FilePath))
			{
				try
				{
					var uri = new Uri(xml.BaseURI);
					FilePath = uri.LocalPath;
					if (DisplayName == null)
					{
						DisplayName = SystemVariables.GetProjectName(FilePath);
					}
				}
				catch (Exception ex)
				{
					Log.TraceException(ex);
				}
			}
			else
			{
				if (DisplayName == null)
				{
					DisplayName = SystemVariables.GetProjectName(FilePath);
				}
			}
			// Set even when DisplayName is still null, so the global project name always mirrors
			// this project after a read.
			SystemVariables.ProjectName = DisplayName;

			bool showLogs, showSummary;
			int jpegQuality;

			// Locals hold values from the older root attributes; they are used only by the version
			// 6 upgrade below, which turns them into parameters.
			showLogs = showSummary = false;
			jpegQuality = -1;

			// These collections are replaced on every call, so reading twice does not pile up
			// entries from the earlier read.
			Options = new Dictionary<string, string>();
			batchCounters = new Dictionary<string, int>();
			documentCounters = new Dictionary<string, int>();
			OutputFormats = new ObservableCollection<OutputFormat>();
			OutputDestinations = new ObservableCollection<OutputDestination>();

			// Skips any XML declaration, whitespace or comments so the check below sees the root
			// element.
			if (xml.NodeType != XmlNodeType.Element)
				xml.MoveToContent();

			// If the root is not a Project element (name compared without case), the whole
			// attribute and child parsing is skipped, but the code after this block still runs.
			if (xml.NodeType == XmlNodeType.Element && string.Compare(xml.Name, "Project", true) == 0)
			{
				string inputString = null;

				InputTypes.Clear();

				// A missing version or one above 7 sets Version to 0 and throws before any other
				// attribute is read. A non-numeric value throws from Int32.Parse.
				string tmp = xml.GetAttribute("version");
				if (tmp == null)
				{
					this.Version = 0;
					throw new InvalidProjectVersionException(Babl.GetString("OpenProjectError") + Babl.GetString("ActivityStatusUnSet") + Babl.GetString("OpenProjectExpected") + 7 + ".");
				}
				int ver = Int32.Parse(tmp);
				if (ver > 7)
				{
					this.Version = 0;
					throw new InvalidProjectVersionException(Babl.GetString("OpenProjectError") + ver + Babl.GetString("OpenProjectExpected") + 7 + ".");
				}
				this.Version = ver;

				// ZoneCollection gets the file's version before any child element is parsed, so
				// zones read later can depend on it.
				ZoneCollection.Version = Version;
				// Any parse failure inside this try is logged and ends the rest of the block. For
				// example, a bad createdon date leaves the speedometer, details and counter
				// attributes unread, but parsing continues after the catch.
				try
				{
					tmp = xml.GetAttribute("guid");
					if (!string.IsNullOrEmpty(tmp))
					{
						Guid = new Guid(tmp);
					}

					if (isReadingRefences)
					{
						tmp = xml.GetAttribute("culture");
						if (tmp != null)
						{
							// When the assembly name or app root directory equals the given value,
							// the user's own culture is used instead of the file's culture code. A
							// lookup that returns null leaves Culture unchanged.
							Culture culture = (SystemVariables.AssemblyName == "IRISmart File" || SystemVariables.AppRootDir == "IRISmart File") ? FindByCode(SystemVariables.UserCulture.Name) : FindByCode(tmp);
							if (culture != null)
							{
								Culture = culture;
							}
						}
					}

					tmp = xml.GetAttribute("createdby");
					if (!string.IsNullOrEmpty(tmp))
						CreationUser = tmp;

					tmp = xml.GetAttribute("createdon");
					if (!string.IsNullOrEmpty(tmp))
						CreationDateTime = DateTime.Parse(tmp);

					tmp = xml.GetAttribute("modifiedby");
					if (!string.IsNullOrEmpty(tmp))
						ModificationUser = tmp;

					tmp = xml.GetAttribute("modifiedon");
					if (!string.IsNullOrEmpty(tmp))
						ModificationDateTime = DateTime.Parse(tmp);

					tmp = xml.GetAttribute("speedometerLocation");
					if (!string.IsNullOrEmpty(tmp))
						SpeedometerLocation = short.Parse(tmp);

					tmp = xml.GetAttribute("speedometerSize");
					if (!string.IsNullOrEmpty(tmp))
						SpeedometerSize = short.Parse(tmp);

					tmp = xml.GetAttribute("showSpeedometer");
					if (!string.IsNullOrEmpty(tmp))
						ShowSpeedometer = bool.Parse(tmp);

					tmp = xml.GetAttribute("showDetails");
					if (!string.IsNullOrEmpty(tmp))
						ShowDetails = bool.Parse(tmp);

                    // A value of 0 leaves the counter as it was, so only non-zero stored counts
                    // overwrite it.
                    tmp = xml.GetAttribute("batchsCounterStats");
                    if (!string.IsNullOrEmpty(tmp) && Int32.Parse(tmp) != 0)
                        StatsBatchsCounter = Int32.Parse(tmp);

                    tmp = xml.GetAttribute("documentsCounterStats");
                    if (!string.IsNullOrEmpty(tmp) && Int32.Parse(tmp) != 0)
                        StatsDocumentsCounter = Int32.Parse(tmp);
				}
				catch (Exception ex)
				{
					Log.TraceException(ex);
				}

                // Each boolean flag below keeps its current value when the attribute is missing or
                // not a valid bool. bool.TryParse accepts True or false in any letter case.
                bool parseOk;
                tmp = xml.GetAttribute("wizardBased");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						WizardBased = parseOk;
					}
				}

				tmp = xml.GetAttribute("autoLearning");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						AutoLearning = parseOk;
					}
				}

				tmp = xml.GetAttribute("invoice");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						Invoice = parseOk;
					}
				}

				tmp = xml.GetAttribute("enableStamp");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						EnableStamp = parseOk;
					}
				}

				tmp = xml.GetAttribute("JalnevoApplicationID");
				// Unlike the flags, this id is reset to 0 when the attribute is missing or empty.
				// It sits outside the try, so a non-numeric value throws out of Read.
				JalnevoApplicationID = !string.IsNullOrEmpty(tmp) ? Int32.Parse(tmp) : 0;

				tmp = xml.GetAttribute("deleteBatch");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						_deleteBatchOnExport = parseOk;
					}
				}

				tmp = xml.GetAttribute("resetdocumentcounter");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						IsResetDocumentCounterOnNewBatch = parseOk;
					}
				}
				
				tmp = xml.GetAttribute("showLogs");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						showLogs = parseOk;
					}
				}

				tmp = xml.GetAttribute("showSummary");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						showSummary = parseOk;
					}
				}

				tmp = xml.GetAttribute("startscanatcreation");
				if (tmp != null)
				{
					if (bool.TryParse(tmp, out parseOk))
					{
						IsStartScanAtCreationEnabled = parseOk;
					}
				}

				tmp = xml.GetAttribute("jpegQuality");
				if (tmp != null)
				{
					// jpegQuality stays -1 when the attribute is absent or not an integer; that -1
					// is what the version 6 upgrade stores.
					if (Int32.TryParse(tmp, out int intValue))
					{
						jpegQuality = intValue;
					}
				}

				string icon = xml.GetAttribute("icon");
				if (icon != null)
				{
					IconString = icon;
				}

				tmp = xml.GetAttribute("input");
				if (!string.IsNullOrEmpty(tmp))
				{
					inputString = tmp;
				}

				string projFormatString = null;
				tmp = xml.GetAttribute("format");
				if (!string.IsNullOrEmpty(tmp))
				{
					projFormatString = tmp;
				}

				string projDstString = null;
				tmp = xml.GetAttribute("destination");
				if (!string.IsNullOrEmpty(tmp))
				{
					projDstString = tmp;
				}

				// The loops below run only while the reader is inside the Project element, which
				// is deeper than its start depth.
				int pFileDepth = xml.Depth;
				if (!isReadingRefences)
				{
					xml.Read();
					bool imagesReaded = false;
					bool descriptionReaded = false;
					// Stops early once both sections are found, leaving the reader inside the
					// Project element.
					while (xml.Depth > pFileDepth && !(descriptionReaded && imagesReaded))
					{
						if (!imagesReaded && xml.NodeType == XmlNodeType.Element && string.Compare(xml.Name, "Images", true) == 0)
						{
							Images.Read(xml);
							imagesReaded = true;
						}
						else if (!descriptionReaded && xml.NodeType == XmlNodeType.Element && string.Compare(xml.Name, "Description", true) == 0)
						{
							Description = xml.ReadElementContentAsString();
							descriptionReaded = true;
						}
						xml.Read();
					}
					return;
				}

				xml.Read();
				// Every branch must move the reader forward, either through a section reader or
				// through ReadElementContentAsString. The final branch steps over any node no
				// branch handles, so the loop cannot stall on it.
				while (xml.Depth > pFileDepth)
				{
					if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Option", StringComparison.InvariantCultureIgnoreCase))
					{
						// Options without a key are skipped whole. A repeated key keeps the last
						// value read.
						string key = xml.GetAttribute("key");
						if (!string.IsNullOrEmpty(key))
						{
							Options[key] = xml.ReadElementContentAsString();
						}
						else
						{
							xml.Skip();
						}
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Description", StringComparison.InvariantCultureIgnoreCase))
					{
						Description = xml.ReadElementContentAsString();
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "ExportTemp", StringComparison.InvariantCultureIgnoreCase))
					{
						// Only the start tag is consumed, so the children of ExportTemp are
						// visited by this same loop as if they were direct children of Project.
						xml.Read();
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Operations", StringComparison.InvariantCultureIgnoreCase))
					{
						Operations.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Parameters", StringComparison.InvariantCultureIgnoreCase))
					{
						Parameters.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && (string.Equals(xml.Name, "PageDefinitions", StringComparison.InvariantCultureIgnoreCase) || string.Equals(xml.Name, "PageTypes", StringComparison.InvariantCultureIgnoreCase) || string.Equals(xml.Name, "Pages", StringComparison.InvariantCultureIgnoreCase)))
					{
						Pages.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && (string.Equals(xml.Name, "DocumentDefinitions", StringComparison.InvariantCultureIgnoreCase) || string.Equals(xml.Name, "DocumentTypes", StringComparison.InvariantCultureIgnoreCase) || string.Equals(xml.Name, "Documents", StringComparison.InvariantCultureIgnoreCase)))
					{
						Documents.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && (string.Equals(xml.Name, "BatchDefinitions", StringComparison.InvariantCultureIgnoreCase) || string.Equals(xml.Name, "BatchTypes", StringComparison.InvariantCultureIgnoreCase)))
					{
						Batches.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "InputType", StringComparison.InvariantCultureIgnoreCase))
					{
						// The constructor is given InputTypes, the list just cleared above.
						new InputType(xml, InputTypes);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "OutputTypes", StringComparison.InvariantCultureIgnoreCase))
					{
						OutputTypes.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "ScriptTypes", StringComparison.InvariantCultureIgnoreCase))
					{
						ScriptTypes.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "DataSourceTypes", StringComparison.InvariantCultureIgnoreCase))
					{
						DataSourceTypes.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Images", StringComparison.InvariantCultureIgnoreCase))
					{
						Images.Read(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Format", StringComparison.InvariantCultureIgnoreCase))
					{
						OutputFormats.Add(new OutputFormat(xml));
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Destination", StringComparison.InvariantCultureIgnoreCase))
					{
						OutputDestinations.Add(new OutputDestination(xml));
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Activities", StringComparison.InvariantCultureIgnoreCase))
					{
						// Each Activities element replaces the whole collection, so the last one
						// in the file wins.
						Activities = new ActivityCollection(xml, null);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Variable", StringComparison.InvariantCultureIgnoreCase))
					{
						readCustomVariable(xml);
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "Zone", StringComparison.InvariantCultureIgnoreCase))
					{
						// The zone goes into a static slot shared by every project, and a later
						// Zone element overwrites an earlier one.
						Zone.Temporary = new Zone(xml, null) { IsTemporary = true };
					}
					else if (xml.NodeType == XmlNodeType.Element && string.Equals(xml.Name, "ImageOperations", StringComparison.InvariantCultureIgnoreCase))
					{
						ImageOperations.Read(xml);
					}
					else if (xml.Depth > pFileDepth)
					{ xml.Read(); }
				}

				// With no InputType elements, the global type named Folders is used if one exists,
				// otherwise the default set. The first entry then becomes the current InputType.
				if (InputTypes.Count < 1)
				{
					if (InputType.AllInputTypes != null && InputType.AllInputTypes.Count > 0 && InputType.AllInputTypes.Any((InputType i) => i.Name.Equals("Folders")))
					{
						InputTypes.Add(InputType.AllInputTypes.FirstOrDefault((InputType i) => i.Name.Equals("Folders")));
					}
					else
					{
						foreach (InputType ipst in InputType.GetDefaultInputTypes())
						{
							InputTypes.Add(ipst);
						}
					}
					this.InputType = InputTypes.First();
				}
				// With no Format elements, every known format is taken.
				if (OutputFormats.Count < 1)
				{
					foreach (OutputFormat format in OutputFormat.AllFormats)
					{
						OutputFormats.Add(format);
					}
				}
				// Keeps only saved formats whose Id is still in OutputFormat.AllFormats,
				// refreshing each from the global one. The index moves on only when an entry is
				// kept, because RemoveAt shifts later items down. Example: saved [A, X, B] with
				// globals A and B; A is updated at 0, X is removed, then B moves into slot 1 and
				// is updated, giving [A, B].
				int formatIndex = 0;
				while (formatIndex < OutputFormats.Count)
				{
					bool updated = false;
					foreach (OutputFormat format in OutputFormat.AllFormats)
					{
						if (format.Id == OutputFormats[formatIndex].Id)
						{
							OutputFormats[formatIndex].Update(format);
							updated = true;
							break;
						}
					}
					if (updated)
					{
						// The format whose Id equals the root format attribute becomes the
						// selected OutputFormat; if none matches, the selection is left as it was.
						if (OutputFormats[formatIndex].Id == projFormatString)
						{
							OutputFormat = OutputFormats[formatIndex];
						}
						formatIndex++;
					}
					else
					{
						OutputFormats.RemoveAt(formatIndex);
					}
				}
				if (OutputDestinations.Count < 1)
				{
					foreach (OutputDestination dst in OutputDestination.AllDestinations)
					{
						OutputDestinations.Add(dst);
					}
				}
				foreach (OutputDestination dst in OutputDestinations)
				{
					// The destination attribute can match an Id, a Name or Name joined to
					// DisplayName by a dash. For example, Name Ftp with DisplayName Main matches
					// Ftp-Main. The first match wins.
					if (projDstString == dst.Id || projDstString == dst.Name || projDstString == dst.Name + "-" + dst.DisplayName)
					{
						OutputDestination = dst;
						break;
					}
				}

				// A missing input attribute selects the type named Folders.
				if (string.IsNullOrEmpty(inputString))
				{
					inputString = "Folders";
				}

				List<InputType> selectedInputs = new List<InputType>();
				
				foreach (InputType t in InputTypes)
				{
					if (t.Name.Equals(inputString))
					{
						selectedInputs.Add(t);
					}
				}
				// When several input types share the name, the one marked IsDefault is preferred.
				// The fallback to the first match applies only when InputType is still null, so a
				// type set earlier, as at the defaults above, is kept.
				if (selectedInputs.Count > 1)
				{
					foreach (InputType t in selectedInputs)
					{
						if (t.IsDefault)
						{
							this.InputType = t;
							break;
						}
					}
					if (this.InputType == null)
					{
						this.InputType = selectedInputs[0];
					}
				}
				else if (selectedInputs.Count == 1)
				{
					this.InputType = selectedInputs[0];
				}
			}

			// Moves the reader past the current node so a caller reading further siblings is not
			// left on this element.
			xml.Read();
			SetIndexingTypes();
			Refactor();

			OcrSettings.UserLanguage = IdrsLanguage.Language.PrimaryLanguage;
			OcrSettings.ProjectLanguage = IdrsLanguage.Language.PrimaryLanguage;

			// Samples sits under _path, and it is created before the upgrade and cleanup steps
			// that write into it and list its files.
			var sampleDir = System.IO.Path.Combine(_path, "Samples");
			if (!Directory.Exists(sampleDir))
				Directory.CreateDirectory(sampleDir);

			Upgrade = false;
			// Upgrades run as a chain. A version 4 file passes all three steps to reach 7 and sets
			// Upgrade, while a version 7 file skips them all.
			if (Version < 5)
			{
				Version = 5;

				// Page images are upgraded for each top-level page and for the pages one level
				// down in its PageDefinitionCollection children.
				foreach (PageDefinition page in Pages)
				{
					page.Images.Upgrade(sampleDir);
					if (page.Children != null)
					{
						foreach (PageDefinitionCollection pd in page.Children.OfType<PageDefinitionCollection>())
						{
							foreach (PageDefinition pd2 in pd.Children)
							{
								pd2.Images.Upgrade(sampleDir);
							}
						}
					}
				}
				foreach (BatchDefinition batch in Batches)
				{
					batch.Upgrade(sampleDir);
				}
				foreach (DocumentDefinition document in Documents)
				{
					document.Upgrade(sampleDir);
				}
				Images.Upgrade(sampleDir);

				Upgrade = true;
			}

			string[] yesOrNo = new string[] { "Yes", "No" };
			if (Version < 6)
			{
				Version = 6;

				// Each parameter is added only when missing, so values already stored in the file
				// win over the converted root attributes.
				if (!Parameters.FindParameter("ShowLogs"))
				{
					Parameters.AddParameter("ShowLogs", showLogs ? "Yes" : "No", yesOrNo, true);
				}
				if (!Parameters.FindParameter("ShowScanSummary"))
				{
					Parameters.AddParameter("ShowScanSummary", showSummary ? "Yes" : "No", yesOrNo, true);
				}
				if (!Parameters.FindParameter("ShowExportSummary"))
				{
					Parameters.AddParameter("ShowExportSummary", showSummary ? "Yes" : "No", yesOrNo, true);
				}
				if (!Parameters.FindParameter("JpegQuality"))
				{
					Parameters.AddParameter("JpegQuality", jpegQuality.ToString(), null, true);
				}

				Upgrade = true;
			}
			if (Version == 6)
			{
				Parameters.RemoveParameter("TreeVirtualization");
				Version = 7;
				Upgrade = true;
			}
			// The defaults below are checked on every read, not only on upgrade, so projects of
			// any version end up with every listed parameter while stored values are kept.
			if (!Parameters.FindParameter("History"))
			{
				Parameters.AddParameter("History", "0", null, true);
			}
			if (!Parameters.FindParameter("AutoSelectInvalid"))
			{
				Parameters.AddParameter("AutoSelectInvalid", "No", yesOrNo, true);
			}
			if (!Parameters.FindParameter("AutoZoom"))
			{
				Parameters.AddParameter("AutoZoom", "Yes", yesOrNo, true);
			}
			if (!Parameters.FindParameter("AutoCapture"))
			{
				Parameters.AddParameter("AutoCapture", "Yes", yesOrNo, true);
			}
			if (!Parameters.FindParameter("AutoProcess"))
			{
				Parameters.AddParameter("AutoProcess", "No", yesOrNo, true);
			}
			if (!Parameters.FindParameter("ResetVariables"))
			{
				Parameters.AddParameter("ResetVariables", "No", yesOrNo, true);
			}
			if (!Parameters.FindParameter("ResetExportFlag"))
			{
				Parameters.AddParameter("ResetExportFlag", "No", yesOrNo, true);
			}
			if (!Parameters.FindParameter("StrictIndexEvaluation"))
			{
				Parameters.AddParameter("StrictIndexEvaluation", SystemVariables.StrictIndexEvaluation ? "Yes" : "No", yesOrNo, true);
			}
			if (!Parameters.FindParameter("StrictIndexValidation"))
			{
				Parameters.AddParameter("StrictIndexValidation", SystemVariables.StrictIndexValidation ? "Yes" : "No", yesOrNo, true);
			}
			{
				// Moves the evaluation parameter to the index currently held by the validation
				// parameter, changing their order in the list; it runs only when both exist.
				var index0 = Parameters.GetParameter("StrictIndexEvaluation");
				var index1 = Parameters.GetParameter("StrictIndexValidation");
				if (index0 != null && index1 != null)
				{
					Parameters.Move(Parameters.IndexOf(index0), Parameters.IndexOf(index1));
				}
			}
			if (!Parameters.FindParameter("AllowSplitMergeInViewer"))
			{
				Parameters.AddParameter("AllowSplitMergeInViewer", SystemVariables.AllowSplitMergeInViewer ? "Yes" : "No", yesOrNo, true);
			}

			// These three parameters are added only when the advanced invoice feature is present
			// and the project is marked as an invoice project.
			if(Feature.HasInvoiceAdv() && Invoice)
			{
				if(!Parameters.FindParameter("LineItems"))
				{
					Parameters.AddParameter("LineItems", "Yes", yesOrNo, true);
				}
				if(!Parameters.FindParameter("SkipWebVerify"))
				{
					Parameters.AddParameter("SkipWebVerify", "No", yesOrNo, true);
				}
				if(!Parameters.FindParameter("ExportJalnevoErrors"))
				{
					Parameters.AddParameter("ExportJalnevoErrors", "Yes", yesOrNo, true);
				}
			}
			
			if (!Parameters.FindParameter("ScanAfterValidation"))
			{
				// The default depends on the Invoice flag: No for invoice projects, Yes otherwise.
				Parameters.AddParameter("ScanAfterValidation", Invoice ? "No" : "Yes", yesOrNo, true);
			}
			if (!Parameters.FindParameter("ExportAll"))
			{
				Parameters.AddParameter("ExportAll", "No", yesOrNo, true);
			}
			// The two-argument FindParameter compares the parameter against Yes. The result is
			// copied into process-wide SystemVariables, so the last project read sets these flags.
			SystemVariables.ExportAll = Parameters.FindParameter("ExportAll", "Yes");
			if (!Parameters.FindParameter("ExportValueNotKey"))
			{
				Parameters.AddParameter("ExportValueNotKey", "No", yesOrNo, true);
			}
			SystemVariables.ExportValueNotKey = Parameters.FindParameter("ExportValueNotKey", "Yes");
			// This flag is changed only when the parameter exists; otherwise the global keeps
			// whatever value it had before.
			if (Parameters.FindParameter("DateVariablesAsString"))
			{
				SystemVariables.DateVariablesAsString = Parameters.FindParameter("DateVariablesAsString", "Yes");
			}

			// For this assembly the two parameters are removed again right after being ensured
			// above, so they never stay in its projects.
			if (SystemVariables.AssemblyName == "IPSxForJalnevo")
			{
				Parameters.RemoveParameter("ResetExportFlag");
				Parameters.RemoveParameter("ScanAfterValidation");
			}

			SystemVariables.DisableEnhancedNaming = Parameters.FindParameter("DisableEnhancedNaming", "Yes");
			SystemVariables.UsePhantomJsPdfConverter = Parameters.FindParameter("UsePhantomJSPDFConverter", "Yes");
			SystemVariables.SkipInvalidImages = Parameters.FindParameter("SkipInvalidImages", "Yes");

			// Reads the first key name when present, otherwise falls back to the second key name.
			if (Parameters.FindParameter("DottedLineHighlights"))
			{
				SystemVariables.DottedLineHighlights = Parameters.FindParameter("DottedLineHighlights", "Yes");
			} else
            {
				SystemVariables.DottedLineHighlights = Parameters.FindParameter("DottedLineHightlights", "Yes");
			}
			
			if (Directory.Exists(SystemVariables.PhantomJsDir))
			{
				// The converter parameter is added only when its directory exists. The global flag
				// above was read before this add, so a project without the parameter leaves the
				// global flag at the value the two-argument FindParameter gives for a missing
				// parameter.
				if (!Parameters.ContainsParameter("UsePhantomJSPDFConverter"))
				{
					string[] yn = { yesOrNo[0], yesOrNo[1] };
					Parameters.AddParameter("UsePhantomJSPDFConverter", "No", yn, false);
				}
			}

			// Gathers every image definition from project, pages, batches and documents into
			// srcImages; any cleanup that reports a change sets Upgrade.
			var srcImages = new List<ImageDefinition>();
			Upgrade |= Images.Cleanup(sampleDir);
			foreach (ImageDefinition image in Images)
			{
				srcImages.Add(image);
			}
			foreach (PageDefinition page in Pages)
			{
				if (page.Images != null)
				{
					Upgrade |= page.Images.Cleanup(sampleDir);
				}
				page.GetImages(srcImages);
			}
			// With pages hidden, the Pages collection is detached from the tree and a fields-only
			// node built from the first page, with its children cleared, takes its place. Nothing
			// is inserted when there are no pages or Pages was not among Children.
			if (!SystemVariables.ShowPages)
			{
				int position = Children.IndexOf(Pages);
				Pages.Parent = null;
				if (Pages.Count > 0)
				{
					PageFieldsDefinition fieldsDefinition = new PageFieldsDefinition(Pages[0]);
					fieldsDefinition.Children.Clear();
					if (position > -1)
					{
						Children.Insert(position, fieldsDefinition);
					}
				}
			}
			foreach (BatchDefinition batch in Batches)
			{
				if (batch.Images != null)
				{
					Upgrade |= batch.Images.Cleanup(sampleDir);
				}
				srcImages.AddRange(batch.Images);
			}
			if (!SystemVariables.ShowBatches)
			{
				int position = Children.IndexOf(Batches);
				Batches.Parent = null;
				if (Batches.Count > 0)
				{
					BatchFieldsDefinition fieldsDefinition = new BatchFieldsDefinition(Batches[0]);
					fieldsDefinition.Children.Clear();
					if (position > -1)
					{
						Children.Insert(position, fieldsDefinition);
					}
				}
			}
			foreach (DocumentDefinition document in Documents)
			{
				if (document.Images != null)
				{
					Upgrade |= document.Images.Cleanup(sampleDir);
				}
				srcImages.AddRange(document.Images);
			}
			if (!SystemVariables.ShowDocuments)
			{
				int position = Children.IndexOf(Documents);
				Documents.Parent = null;
				if (Documents.Count > 0)
				{
					DocumentFieldsDefinition fieldsDefinition = new DocumentFieldsDefinition(Documents[0]);
					fieldsDefinition.Children.Clear();
					if (position > -1)
					{
						Children.Insert(position, fieldsDefinition);
					}
				}
			}
			// Files in Samples whose name matches no collected image DisplayName, ignoring case,
			// are deleted. A failure on one file is swallowed so the remaining files are still
			// checked.
			var di = new DirectoryInfo(sampleDir);
			foreach (FileInfo file in di.EnumerateFiles())
			{
				try
				{
					if (!srcImages.Any((ImageDefinition image) => image.DisplayName.Equals(file.Name, StringComparison.InvariantCultureIgnoreCase)))
					{
						File.Delete(file.FullName);
					}
				}
				catch (Exception)
				{
				}
			}

			if(ProjectManager.CurrentUser != null)
				SystemVariables.UserName = ProjectManager.CurrentUser.Name;
			// Runs after every SystemVariables assignment in this method, including the user name
			// just set.
			GlobalContext.Instance.SetSystemVariables();
		}

		/// <summary>
		/// Depth-first walk adding each page's indexing type, when it has fields, before those of
		/// its nested pages; a null collection ends that branch.
		/// </summary>
		private void GetIndexingTypes(PageDefinitionCollection pages, ref List<IndexingType> types)
		{
			if (pages == null)
			{
				return;
			}
			foreach (PageDefinition page in pages)
			{
				if (page.IndexingType.Fields != null)
				{
					types.Add(page.IndexingType);
				}
				GetIndexingTypes(page.Pages, ref types);
			}
		}

		/// <summary>
		/// Builds a new list for each item kind (page, batch, document) and hands it to
		/// TypesContext; only types whose Fields is not null are included.
		/// </summary>
		private void SetIndexingTypes()
		{
			List<IndexingType> list = new List<IndexingType>();
			GetIndexingTypes(Pages, ref list);
			TypesContext.SetIndexingTypes(ItemType.Page, list);
			list = new List<IndexingType>();
			foreach (BatchDefinition batch in Batches)
			{
				if (batch.IndexingType.Fields != null)
				{
					list.Add(batch.IndexingType);
				}
			}
			TypesContext.SetIndexingTypes(ItemType.Batch, list);
			list = new List<IndexingType>();
			foreach (DocumentDefinition doc in Documents)
			{
				if (doc.IndexingType.Fields != null)
				{
					list.Add(doc.IndexingType);
				}
			}
			TypesContext.SetIndexingTypes(ItemType.Document, list);
		}

		/// <summary>
		/// Stores hashes of two serializations: Write(false) becomes _footprint and Write(true)
		/// becomes _limitedFootprint.
		/// </summary>
		public void TakeFootprint()
		{
			_footprint = Crypto.Hash(Write(false));
			_limitedFootprint = Crypto.Hash(Write(true));
		}
	}
}
