/*
 * Reads, writes, reloads, renames and snapshots the project that the application works on, and
 * pushes its settings into the shared static state. Write serializes the whole project as a
 * Project element. HasChanges and HasLimitedChanges hash a fresh serialization and compare it with
 * footprints taken at the end of Load. Load resets the global state, reads the file, then applies
 * parameters, default indexing types and plugin handlers before taking that footprint. BeginEdit,
 * CancelEdit and EndEdit share _guid, which names a temporary copy of the project directory, so
 * BeginEdit must run first. Unload tears down what Load set up, including the static current
 * project.
 */
using IPSxCore;
using IPSxCore.Ihm.Popups;
using IPSxCore.Ihm.Views;
using IPSxCore.IndexingFields;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Xml;
using IPSxCore.Sets;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
	public partial class Project : HierarchicalData, IContext
	{
		/// <summary>
		/// Nothing is written while Version is zero; otherwise Version is raised to 7 and the file
		/// is always stamped as version 7. The alternate name and guid let a copy be written under
		/// another identity. isLimited is passed on only to operations, documents and batches.
		/// </summary>
		private void Write(XmlWriter xml, string alternateName = null, string alternateGuid = null, bool isLimited = false)
		{
			if (Version == 0) return;
			Version = 7;
			xml.WriteStartElement("Project");
			if (alternateGuid == null)
				alternateGuid = Guid.ToString();
			xml.WriteAttributeString("version", 7.ToString());
			xml.WriteAttributeString("guid", alternateGuid);
			if (!string.IsNullOrEmpty(_icon))
				xml.WriteAttributeString("icon", _icon);
			if (_culture != null)
				xml.WriteAttributeString("culture", _culture.Code);
			xml.WriteAttributeString("createdby", CreationUser);
			// The "o" round-trip format keeps the full date and time, and GetModificationDate
			// reads it back with DateTime.Parse.
			xml.WriteAttributeString("createdon", CreationDateTime.ToString("o"));
			xml.WriteAttributeString("modifiedby", ModificationUser);
			xml.WriteAttributeString("modifiedon", ModificationDateTime.ToString("o"));
			xml.WriteAttributeString("speedometerSize", SpeedometerSize.ToString("D"));
			xml.WriteAttributeString("speedometerLocation", SpeedometerLocation.ToString("D"));
			xml.WriteAttributeString("showSpeedometer", ShowSpeedometer.ToString());
			xml.WriteAttributeString("showDetails", ShowDetails.ToString());
			xml.WriteAttributeString("autoLearning", AutoLearning.ToString());
			xml.WriteAttributeString("invoice", Invoice.ToString());
			var fingerprint = FingerprintIsEnabled(Pages);
			xml.WriteAttributeString("fingerprint", fingerprint.ToString());
			// Some attributes are written only for particular host applications, so one project
			// can produce different XML depending on which program saves it.
			if (SystemVariables.AssemblyName == "IRISmart File")
				xml.WriteAttributeString("enableStamp", EnableStamp.ToString());
			if (SystemVariables.AppRootDir == "IPSxForJalnevo")
				xml.WriteAttributeString("JalnevoApplicationID", JalnevoApplicationID.ToString());
			xml.WriteAttributeString("deleteBatch", _deleteBatchOnExport.ToString());
			xml.WriteAttributeString("resetdocumentcounter", IsResetDocumentCounterOnNewBatch.ToString());
			xml.WriteAttributeString("startscanatcreation", IsStartScanAtCreationEnabled.ToString());
			if (_inputType != null)
				xml.WriteAttributeString("input", _inputType.Name);
			if (OutputFormat != null)
				xml.WriteAttributeString("format", OutputFormat.Id);
			if (OutputDestination != null)
			{
				// When a destination has no Id it is identified by name and display name joined
				// with a dash, for example "Ftp-Server A".
				if (!string.IsNullOrEmpty(OutputDestination.Id))
					xml.WriteAttributeString("destination", OutputDestination.Id);
				else
					xml.WriteAttributeString("destination", OutputDestination.Name + "-" + OutputDestination.DisplayName);
			}
			if (alternateName == null)
				alternateName = DisplayName;
			// Writing also records the name written as the global project name, so saving under an
			// alternate name changes SystemVariables.ProjectName as a side effect.
			SystemVariables.ProjectName = alternateName;
			xml.WriteElement("Name", alternateName);
			// Each option becomes its own Option element, with the key as an attribute and the
			// value as text.
			foreach (var key in Options.Keys)
			{
				xml.WriteStartElement("Option");
				xml.WriteAttribute("key", key);
				xml.WriteValue(Options[key]);
				xml.WriteEndElement();
			}
			xml.WriteElement("Description", Description);
			foreach (var inputType in InputTypes)
				inputType.Write(xml);
			// The temporary zone is saved with -1 and true, and is left out entirely for IRISmart
			// File.
			if (Zone.Temporary != null && SystemVariables.AssemblyName != "IRISmart File")
				Zone.Temporary.Write(xml, -1, true);
			Images.Write(xml);
			if (SystemVariables.AssemblyName == "IRISmart File")
				ImageOperations.Write(xml);
			Operations.Write(xml, isLimited);
			Pages.Write(xml);
			Documents.Write(xml, isLimited);
			Batches.Write(xml, isLimited);
			OutputTypes.Write(xml);
			ScriptTypes.Write(xml);
			DataSourceTypes.Write(xml);
			Parameters.Write(xml);
			//write the outputs, if they're still there
			if (OutputTypes.Count < 1)
			{
				foreach (var format in OutputFormats)
					format.Write(xml);
				foreach (var destination in OutputDestinations)
					destination.Write(xml);
			}
			Activities.Write(xml);
			writeCustomVariables(xml);
			xml.WriteEndElement();
		}

		/// <summary>
		/// Hashes the serialization produced by the Write overload that takes isLimited (false
		/// here) and compares it with _footprint; any difference in the written XML counts as a
		/// change.
		/// </summary>
		public bool HasChanges()
		{
			var other = Crypto.Hash(Write(false));
			return !string.Equals(_footprint, other);
		}

		/// <summary>
		/// Same comparison as HasChanges, using the limited serialization and its own stored
		/// footprint.
		/// </summary>
		public bool HasLimitedChanges()
		{
			var other = Crypto.Hash(Write(true));
			return !string.Equals(_limitedFootprint, other);
		}

		/// <summary>
		/// Assigning FilePath notifies the path-dependent items of the move before the save writes
		/// to the new location.
		/// </summary>
		public void SaveAs(string path)
		{
			FilePath = path;
			Save(null, null, true);
		}

		/// <summary>
		/// Reads a project file into this instance without making it current and without applying
		/// the parameters that Load applies. Errors are logged and rethrown, and the reader is
		/// disposed either way.
		/// </summary>
		public void LoadFrom(string path)
		{
			Clear();
			XmlReader reader = null;
			try
			{
				reader = XmlReader.Create(path);
				// Read is called until the reader reaches the end of the file, so each call must
				// advance the reader.
				while (!reader.EOF)
					Read(reader, true);
			}
			catch (Exception e)
			{
				Log.TraceException(e);
				throw;        
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <summary>
		/// Renames by moving the project directory and then the cache directory under the new name,
		/// updating the properties, saving, and sending a refresh event. isCurrent controls whether
		/// the global cache directory, storage paths and last-project setting follow the rename.
		/// </summary>
		public void Rename(string name, bool isCurrent, Node root = null)
		{
			var systemDirectory = SystemVariables.GetProjectDir();
			var currentDirectory = System.IO.Path.GetDirectoryName(FilePath);
			var targetDirectory = System.IO.Path.Combine(systemDirectory, name);
			//sets the new project directory
			var projectMoved = Directory.Exists(currentDirectory);
			// If the project directory does not exist, nothing is moved, but the properties still
			// point into the target directory.
			if (projectMoved)
			{
				try
				{
					Directory.Move(currentDirectory, targetDirectory);
				}
				catch (Exception e)
				{
					// A failed project-directory move is only logged and ends the rename with
					// nothing changed.
					Console.WriteLine(e);
					return;
				}
			}

			//sets the new cache directorys
			var current = System.IO.Path.GetDirectoryName(Cache);
			if (!string.IsNullOrEmpty(current) && Directory.Exists(current))
			{
				var target = System.IO.Path.Combine(SystemVariables.CacheRootDirectory, name);
				// The project directory has already moved by then, so a failure here moves it back
				// before the exception goes on, leaving both directories and the settings unchanged.
				try
				{
					Directory.Move(current, target);
				}
				catch
				{
					if (projectMoved)
						Directory.Move(targetDirectory, currentDirectory);
					throw;
				}
				if(isCurrent)
					Storage.UpdatePaths(target);
			}
			// current is reused here to hold the new project file path inside the target
			// directory.
			current = System.IO.Path.Combine(targetDirectory, "project.ipsx");
			Properties.Name = name;
			Properties.Path = current;
			if (isCurrent)
				SystemVariables.CacheDirectory = System.IO.Path.GetDirectoryName(Cache);
			// The save happens only after the properties point at the new location, so the file is
			// written into the moved directory.
			Save(null, null, true);
			if (root != null)
				Storage.Save(root, Cache);
			if (isCurrent)
				UserSettings.Current.LastProject = Properties.Name;

			GlobalContext.SendEvent("refresh", this);
		}

		/// <summary>
		/// Returns the modifiedon attribute of the root Project element without loading the
		/// project. DateTime.MinValue is returned when there is no file path, when the root is
		/// another element, when the attribute is missing or empty, and when reading or parsing
		/// throws; the exception is logged.
		/// </summary>
		public DateTime GetModificationDate()
		{
			XmlReader reader = null;
			var date = DateTime.MinValue;
			if (string.IsNullOrEmpty(FilePath))
				return DateTime.MinValue;
			try
			{
				reader = XmlReader.Create(filePath);
				// MoveToContent skips the XML declaration, comments and whitespace to reach the
				// root element.
				if(reader.NodeType != XmlNodeType.Element)
					reader.MoveToContent();
				if (reader.NodeType == XmlNodeType.Element && string.Compare(reader.Name, "Project", true) == 0)
				{
					var result = reader.GetAttribute("modifiedon");
					if (!string.IsNullOrEmpty(result))
						date = DateTime.Parse(result);
				}
			}
			catch (Exception e)
			{
				Log.TraceException(e);
			}
			finally
			{
				reader?.Dispose();
			}
			return date;
		}

		/// <summary>
		/// The target is emptied before copying, so it ends up holding the source's files rather
		/// than a mix of old and new files.
		/// </summary>
		private static void CopyFiles(string source, string target)
		{
			FileIO.TryDeleteDirectory(target, "*.*");
			FileIO.CopyFiles(source, target);
		}

		/// <summary>
		/// Takes a snapshot of the project directory into a temporary folder named after a new
		/// guid. A failed copy is only logged, so editing can start without a snapshot.
		/// </summary>
		public void BeginEdit()
		{
			_guid = Guid.NewGuid();
			var target = System.IO.Path.Combine(FileIO.GetTempPath(), _guid.ToString());
			try
			{
				CopyFiles(SystemVariables.GetProjectDirectory(), target);
			}
			catch(Exception e)
			{
				Log.TraceException(e);
			}
		}

		/// <summary>
		/// Restores the snapshot when it exists and then always reloads the project from disk,
		/// which discards in-memory edits even when no snapshot could be copied.
		/// </summary>
		public void CancelEdit()
		{
			var target = System.IO.Path.Combine(FileIO.GetTempPath(), _guid.ToString());
            if(Directory.Exists(target))
				CopyFiles(target, SystemVariables.GetProjectDirectory());
			Load(true);
			// After the reload, each field-definition node is given the fields of the first batch,
			// document or page, or null if there are none.
			if (SystemVariables.AssemblyName.Equals("IPSxForJalnevo"))
			{
				var batchFieldDef = Children.OfType<BatchFieldsDefinition>().FirstOrDefault();
				if (batchFieldDef?.IndexingType != null)
				{
					batchFieldDef.IndexingType.Fields = Batches.FirstOrDefault()?.Fields;
				}

				var documentFieldDef = Children.OfType<DocumentFieldsDefinition>().FirstOrDefault();
				if (documentFieldDef?.IndexingType != null)
				{
					documentFieldDef.IndexingType.Fields = Documents.FirstOrDefault()?.Fields;
				}

				var pageFieldDef = Children.OfType<PageFieldsDefinition>().FirstOrDefault();
				if (pageFieldDef?.IndexingType != null)
				{
					pageFieldDef.IndexingType.Fields = Pages.FirstOrDefault()?.Fields;
				}
			}
		}

		/// <summary>
		/// Deletes the snapshot, which makes later edits permanent; after this, CancelEdit only
		/// reloads.
		/// </summary>
		public void EndEdit()
		{
			var target = System.IO.Path.Combine(FileIO.GetTempPath(), _guid.ToString());
			if (Directory.Exists(target))
				FileIO.TryDeleteDirectory(target, "*.*");
		}

		/// <summary>
		/// Returns false without doing anything when no project is current.
		/// </summary>
		public static bool UnloadCurrent()
		{
			if (Current == null) return false;
			Current.Unload();
			return true;
		}

		/// <summary>
		/// Clears memory of project information
		/// </summary>
		private void Unload()
		{
			// Each settings object is disposed before its collection is cleared, so nothing still
			// refers to a disposed setting.
			if (InputTypes != null && InputTypes.Any())
			{
				foreach (var inputType in InputTypes)
				{
					inputType.Settings?.Dispose();
				}
				InputTypes.Clear();
			}

			if (OutputTypes != null && OutputTypes.Any())
			{
				foreach (var outputType in OutputTypes)
				{
					if (outputType.Destinations != null && outputType.Destinations.Any())
					{
						foreach (var destination in outputType.Destinations)
						{
							destination.Settings?.Dispose();
						}
						outputType.Destinations.Clear();
					}

					if (outputType.Formats != null && outputType.Formats.Any())
					{
						foreach (var format in outputType.Formats)
						{
							format.Settings?.Dispose();
						}
						outputType.Formats.Clear();
					}
				}
				OutputTypes.Clear();
			}

			foreach (var flow in flows)
			{
				flow?.Clear();
			}
			
			// The static contexts, node trees, default indexing types, expression helper and
			// script functions are reset so that the next project loaded starts from an empty
			// shared state.
			Core.Context = null;
			if (Node.Pending != null && Node.Pending.ChildCount > 0)
				Node.Pending.Clear();
			if (Node.Master.ChildCount > 0)
				Node.Master.Clear();
			IndexingTypeCollection.ClearDefault();
			DataSourceContext.Instance.ExpressionHelper = null;
			IPSxCore.Expression.ExpressionBase.ScriptFunctions.Clear();
			Context = null;
			_current = null;
		}

		/// <summary>
		/// Loads FilePath as the current project. Global state is reset first, the file is read,
		/// then defaults, parameters, plugin handlers and scripts are applied, and the footprint is
		/// taken last. Any exception inside the read and set-up is logged and rethrown, so Current
		/// may then refer to a partly loaded project.
		/// </summary>
		public void Load(bool isReadingReferences = true)
		{
			GlobalContext.Instance.Initialize();
			SystemVariables.Reset();
			Clear();
			Core.Context = this; //set it now so that storages can be initialized
			Current = this; //to prevent unwanted behaviors
			XmlReader reader = null;
			try
			{
				reader = XmlReader.Create(filePath);
				reader.MoveToContent();
				while (!reader.EOF)
					Read(reader, isReadingReferences);

				SystemVariables.ProjectName = DisplayName;

				if (Batches == null)
				{
					IndexingTypeCollection.DefaultBatchType = TypesContext.DefaultBatchType;
				}
				else
				{
					// If several batches are marked as default, the last one in the collection
					// wins because each match overwrites the previous one. Documents below follow
					// the same rule.
					foreach (var batch in Batches)
					{
						if (batch.IsDefault)
							IndexingTypeCollection.DefaultBatchType = batch.IndexingType;
					}
				}

				if (Documents == null)
				{
					IndexingTypeCollection.DefaultDocumentType = TypesContext.DefaultDocumentType;
				}
				else
				{
					foreach (var document in Documents)
					{
						if (document.IsDefault)
							IndexingTypeCollection.DefaultDocumentType = document.IndexingType;
					}
				}

				// For the three binarization settings the user setting takes precedence and the
				// project parameter is used only when the user setting is null. Any value other
				// than exactly "Yes" counts as false.
				var val = UserSettings.Current.BinarizationSmoothing ?? Current.GetParameter("BinarizationSmoothing");
				if (val != null)
					SystemVariables.BinarizationSmoothing = val == "Yes";
				val = UserSettings.Current.BinarizationThreshold ?? Current.GetParameter("BinarizationThreshold");
				if (val != null)
				{
					if (int.TryParse(val, out var value))
						SystemVariables.BinarizationThreshold = value;
				}
				val = UserSettings.Current.BinarizationAdvanced ?? Current.GetParameter("BinarizationAdvanced");
				if (val != null)
					SystemVariables.BinarizationAdvanced = val == "Yes";
				// For the settings from here on the order is reversed: the user setting is applied
				// first and a project parameter, when present, overwrites it, so the project wins.
				if (UserSettings.Current.ScanAfterValidation != null)
					SystemVariables.ScanAfterValidation = UserSettings.Current.ScanAfterValidation.Value;
				val = Current.GetParameter("ScanAfterValidation");
				if (val != null)
					SystemVariables.ScanAfterValidation = val == "Yes";
				if (UserSettings.Current.StrictIndexEvaluation != null)
					SystemVariables.StrictIndexEvaluation = UserSettings.Current.StrictIndexEvaluation.Value;
				val = Current.GetParameter("StrictIndexEvaluation");
				if (val != null)
					SystemVariables.StrictIndexEvaluation = val == "Yes";
				if (UserSettings.Current.StrictIndexValidation != null)
					SystemVariables.StrictIndexValidation = UserSettings.Current.StrictIndexValidation.Value;
				val = Current.GetParameter("StrictIndexValidation");
				if (val != null)
					SystemVariables.StrictIndexValidation = val == "Yes";
				if (UserSettings.Current.AllowSplitMergeInViewer != null)
					SystemVariables.AllowSplitMergeInViewer = UserSettings.Current.AllowSplitMergeInViewer.Value;
				val = Current.GetParameter("AllowSplitMergeInViewer");
				if (val != null)
					SystemVariables.AllowSplitMergeInViewer = val == "Yes";
				if (UserSettings.Current.ShowOperationsInNavigation != null)
					SystemVariables.ShowOperationsInNavigation = UserSettings.Current.ShowOperationsInNavigation.Value;
				val = Current.GetParameter("ShowOperationsInNavigation");
				if (val != null)
					SystemVariables.ShowOperationsInNavigation = val == "Yes";
				if (UserSettings.Current.FastMode != null)
					SystemVariables.FastMode = UserSettings.Current.FastMode.Value;
				val = Current.GetParameter("FastMode");
				if (val != null)
					SystemVariables.FastMode = val == "Yes";
				if (UserSettings.Current.FieldsPanelRefresh != null)
					SystemVariables.FieldsPanelRefresh = UserSettings.Current.FieldsPanelRefresh.Value;
				val = Current.GetParameter("FieldsPanelRefresh");
				if (val != null)
					SystemVariables.FieldsPanelRefresh = val == "Yes";
				if (UserSettings.Current.StreamThumbnails != null)
					SystemVariables.StreamThumbnails = UserSettings.Current.StreamThumbnails.Value;
				val = Current.GetParameter("StreamThumbnails");
				if (val != null)
					SystemVariables.StreamThumbnails = val == "Yes";
				if (UserSettings.Current.ThumbnailsRendering != null)
					SystemVariables.ThumbnailsRendering = UserSettings.Current.ThumbnailsRendering.Value;
				val = Current.GetParameter("ThumbnailsRendering");
				if (val != null)
					SystemVariables.ThumbnailsRendering = val == "Yes";
				if (UserSettings.Current.NoThumbnails != null)
					SystemVariables.NoThumbnails = UserSettings.Current.NoThumbnails.Value;
				val = Current.GetParameter("NoThumbnails");
				if (val != null)
					SystemVariables.NoThumbnails = val == "Yes";

				if (UserSettings.Current.DisableRefactorInDesign != null)
					SystemVariables.DisableRefactorInDesign = UserSettings.Current.DisableRefactorInDesign.Value;
				val = Current.GetParameter("DisableRefactorInDesign");
				if (val != null)
					SystemVariables.DisableRefactorInDesign = val == "Yes";

				if (UserSettings.Current.EnableDragAndDropOnFields != null)
					SystemVariables.EnableDragAndDropOnFields = UserSettings.Current.EnableDragAndDropOnFields.Value;
				val = Current.GetParameter("EnableDragAndDropOnFields");
				if (val != null)
					SystemVariables.EnableDragAndDropOnFields = val == "Yes";

				val = Current.GetParameter("ShowLogs");
				if (val != null)
					SystemVariables.ShowLogs = val == "Yes";

				if (UserSettings.Current.SideName != null)
					SystemVariables.SideName = UserSettings.Current.SideName.Value;
				val = Current.GetParameter("SideName");
				if (val != null)
					SystemVariables.SideName = val == "Yes";
				if (UserSettings.Current.SideIcon != null)
					SystemVariables.SideIcon = UserSettings.Current.SideIcon.Value;
				val = Current.GetParameter("SideIcon");
				if (val != null)
					SystemVariables.SideIcon = val == "Yes";
				val = Current.GetParameter("ShowRename");
				if (val != null)
					SystemVariables.ShowRename = val == "Yes";
				val = Current.GetParameter("ResetTypeOnSplit");
				if (val != null)
					SystemVariables.ResetTypeOnSplit = val == "Yes";
				val = Current.GetParameter("ResetFieldsOnSplit");
				if (val != null)
					SystemVariables.ResetFieldsOnSplit = val == "Yes";
				val = Current.GetParameter("ResetTargetOnMerge");
				if (val != null)
					SystemVariables.ResetTargetOnMerge = val == "Yes";
				// Numeric parameters that fail int.TryParse are ignored, leaving the value set by
				// SystemVariables.Reset.
				val = Current.GetParameter("FingerPrintTimeOut");
				if (val != null && int.TryParse(val, out var timeout))
					SystemVariables.FingerPrintTimeOut = timeout;
				val = Current.GetParameter("FingerPrintConfidence");
				if (val != null && int.TryParse(val, out var confidenceLevel))
					SystemVariables.FingerPrintConfidence = confidenceLevel;
				val = Current.GetParameter("CacheDataSource");
				if (val != null) SystemVariables.CacheDataSource = val == "Yes";
				val = Current.GetParameter("SelectText");
				if (val != null) SystemVariables.SelectText = val == "Yes";
				val = Current.GetParameter("DeleteBatchOnExport");
				if (val != null) SystemVariables.DeleteBatchOnExport = val == "Yes";
				val = Current.GetParameter("AutoSelect");
				if (val != null) SystemVariables.AutoSelect = val == "Yes";
				val = Current.GetParameter("RemoveTabs");
				if (val != null) SystemVariables.RemoveTabs = val == "Yes";
				val = Current.GetParameter("AlwaysBinarize");
				if (val != null) SystemVariables.AlwaysBinarize = val == "Yes"; 
				val = Current.GetParameter("AutoRotateAllImages");
				if (val != null) SystemVariables.AutoRotateAllImages = val == "Yes";
				val = Current.GetParameter("ImageSplitMultipageSeparation");
				if (val != null) SystemVariables.ImageSplitMultipageSeparation = val == "Yes";
                val = Current.GetParameter("CollisionHandlingAppend");
				if (val != null) SystemVariables.CollisionHandlingAppend = val == "Yes";

                val = Current.GetParameter("PDFConverterExe");
				if (val != null) SystemVariables.PdfConverterExe = val;

				val = Current.GetParameter("InputFileTimeout");
				if (val != null && int.TryParse(val, out var fileTimeout)) SystemVariables.InputFileTimeout = fileTimeout;

				// Big document export limits PDF output to one thread and 300000000 of memory.
				// Otherwise the thread count is 0, the memory limit defaults to 500000000, and the
				// per-thread values are set only if present. The unsigned parses throw on
				// non-numeric text, which makes Load fail through the catch below.
				if (Current.Parameters.FindParameter("BigDocumentExport", "Yes")) 
				{
					SystemVariables.OutputDocumentPdfThreadCount = 1;
					SystemVariables.OutputDocumentMaximumMemoryConsumption = 300000000;
				}
				else
				{
					SystemVariables.OutputDocumentPdfThreadCount = 0;
					val = Current.GetParameter("OutputDocumentMaximumMemoryConsumption");
					if (val == null)
					{
						SystemVariables.OutputDocumentMaximumMemoryConsumption = 500000000;
					}
					else
					{
						SystemVariables.OutputDocumentMaximumMemoryConsumption = ulong.Parse(val);
					}


					val = Current.GetParameter("OutputDocumentThreadMemoryUsage");
					if (val != null)
					{
						SystemVariables.OutputDocumentThreadMemoryUsage = uint.Parse(val);
					}

					val = Current.GetParameter("OutputDocumentThreadMemoryUsageImageLoading");
					if (val != null)
					{
						SystemVariables.OutputDocumentThreadMemoryUsageImageLoading = uint.Parse(val);
					}
				}

				// Unlike most parameters, a missing output resolution is explicitly set back to 0.
				val = Current.GetParameter("OutputImageResolution");
				if (val != null)
				{
					SystemVariables.OutputImageResolution = uint.Parse(val);
				}
				else
				{
					SystemVariables.OutputImageResolution = 0;
				}
				if (SystemVariables.AssemblyName == "IPSxForJalnevo")
				{
					// Every activity is assigned to the supervisors group, and any input type
					// other than file or scan input is removed.
					foreach (var activity in Activities)
					{
						if (activity.AuthorizedGroup != Group.SupervisorsId)
						{
							activity.AuthorizedGroup = Group.SupervisorsId;
						}
					}
					if (InputType.Name != "InputFile" && InputType.Name != "InputScan")
					{
						InputType = null;
					}
				}
				// The field-definition nodes are re-parented to this project, and the batch and
				// document definitions get fixed display names.
				var batchFieldDef = Children.OfType<BatchFieldsDefinition>().FirstOrDefault();
				if(batchFieldDef != null)
				{
					batchFieldDef.Definition.DisplayName = "Batch";
					batchFieldDef.Parent = this;
				}

				var documentFieldDef = Children.OfType<DocumentFieldsDefinition>().FirstOrDefault();
				if (documentFieldDef != null)
				{
					documentFieldDef.Definition.DisplayName = "Document";
					documentFieldDef.Parent = this;
				}

				var pageFieldDef = Children.OfType<PageFieldsDefinition>().FirstOrDefault();
				if (pageFieldDef != null)
				{
					pageFieldDef.Parent = this;
				}

				EventHandlers = new List<CsEventHandler>();
				var pluginPath = System.IO.Path.Combine(Path, "Plugins");
				if (Directory.Exists(pluginPath))
				{
					// Only plugin subfolders whose name starts with "mcxxe", ignoring case, are
					// tried. A handler is kept only if both Load and Initialize("EN") succeed; a
					// folder that fails is skipped silently.
					foreach (var directory in new List<string>(Directory.EnumerateDirectories(pluginPath)))
					{
						var item = System.IO.Path.GetFileName(directory);
						if (!string.IsNullOrEmpty(item) && item.StartsWith("mcxxe", StringComparison.InvariantCultureIgnoreCase))
						{
							var handler = new CsEventHandler
							{
								Target = item
							};
							if (handler.Load() && handler.Initialize("EN"))
							{
								EventHandlers.Add(handler);
							}
						}
					}
				}

				ReadSettingsCounter();
				ScriptTypes.CompileScripts();   // the expressions call this project's functions, no longer the previous one's
				SetCultureAsGlobal();
				Refresh();
			}
			catch (Exception e)
			{
				Log.TraceException(e);
				throw;
			}
			finally
			{
				reader?.Dispose();
			}
			// An upgraded project is saved right away, before the footprint is taken, so the saved
			// upgrade does not count as a pending change.
			if (Upgrade)
				Save(null, null, true);
			// The footprint taken here is the baseline that HasChanges and HasLimitedChanges
			// compare against.
			TakeFootprint();
		}

        public string FilePath
		{
			get { return filePath; }
			set { SetFilePath(value); }
		}

		/// <summary>
		/// Keeps filePath and its directory _path in step. When a directory was already set, input
		/// settings, pages, documents, batches and operations are told the old and new directory so
		/// that paths under the project can be rewritten. On the first assignment the old directory
		/// is null and no one is notified.
		/// </summary>
		private void SetFilePath(string value)
		{
			var oldpath = _path;
			filePath = value;
			_path = System.IO.Path.GetDirectoryName(filePath);
			if (oldpath != null)
			{
				foreach (var inputType in InputTypes)
					inputType.Settings?.OnProjectPathChanged(oldpath, _path);
				foreach (var page in Pages)
					page.OnProjectPathChanged(oldpath, _path);
				foreach (var document in Documents)
					document.OnProjectPathChanged(oldpath, _path);
				foreach (var batch in Batches)
					batch.OnProjectPathChanged(oldpath, _path);
				Operations.OnProjectPathChanged(oldpath, _path);
			}
			OnPropertyChanged("Path");
			OnPropertyChanged("FilePath");
		}

		public string Path
		{
			get { return _path; }
			// Setting Path changes the directory but keeps the file name: with
			// "C:\P\A\project.ipsx", setting "C:\P\B" gives "C:\P\B\project.ipsx".
			set { SetFilePath(System.IO.Path.Combine(value, System.IO.Path.GetFileName(filePath))); }
		}

		public string GetProjectPath()
		{
			return Path;
		}

		public static string GetFlowPath(string file)
		{
			return SystemVariables.FindFlow(SystemVariables.GetProjectDir(), file);
		}

		/// <summary>
		/// A null or empty name is returned unchanged. When no flow is found, the empty or null
		/// flow result is returned instead of a config path.
		/// </summary>
		public static string GetConfigPath(string file)
		{
			if (string.IsNullOrEmpty(file)) return file;
			var flow = GetFlowPath(file);
			return !string.IsNullOrEmpty(flow) ? SystemVariables.FindConfig(flow) : flow;
		}
	}

}
