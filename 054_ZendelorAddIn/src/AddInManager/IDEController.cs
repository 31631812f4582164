using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using EnvDTE;


namespace Zendelor.AddIn.AddInManager
{
	/// <summary>
	/// Helper class that controls some of the IDE's behavior and events
	/// </summary>
	[ComVisible(false)]
	public class IDEController
	{
		private AddInIDEEnvironment m_AddInIDEEnvironment;

		/// <summary>
		/// Object constructor
		/// </summary>
		internal IDEController(AddInIDEEnvironment Env)
			: base()
		{
			m_AddInIDEEnvironment = Env;
		}

		/// <summary>
		/// Gets a value indicating whether any AddIn is currently debugged
		/// </summary>
		public bool IsDebugging
		{
			get { return m_AddInIDEEnvironment.IsDebugging; }
		}

		/// <summary>
		/// Gets the Solution object of the IDE
		/// </summary>
		public Solution Solution
		{
			get { return m_AddInIDEEnvironment.m_DTE.Solution; }
		}

		/// <summary>
		/// Gets a value indicating whether the AddIns are saved in the project
		/// </summary>
		public bool AddInsSavedInProject
		{
			get { return m_AddInIDEEnvironment.AddInSavedInProject; }
		}

		/// <summary>
		/// Occurs when the IDE detects that a project item, such as an aspx page, is modified but not saved to disk
		/// </summary>
		public event EventHandler OnProjectModified;
		/// <summary>
		/// Raises the OnProjectModified event of the IDEController component
		/// </summary>
		/// <param name="e">Argument for the event</param>
		internal void RaiseOnProjectModified(EventArgs e)
		{
			if (OnProjectModified != null)
				OnProjectModified(this, e);
		}

		/// <summary>
		/// Occurs when the IDE detects that a project item is being closed
		/// </summary>
		public event EventHandler OnClose;
		/// <summary>
		/// Raises the OnClose event of the IDEController component
		/// </summary>
		/// <param name="e">Argument for the event</param>
		internal void RaiseOnClose(EventArgs e)
		{
			if (OnClose != null)
				OnClose(this, e);
		}

		/// <summary>
		/// Occurs when the IDE detects that a project item is being saved
		/// </summary>
		public event EventHandler OnSave;
		/// <summary>
		/// Raises the OnSave event of the IDEController component
		/// </summary>
		/// <param name="e">Argument for the event</param>
		internal void RaiseOnSave(EventArgs e)
		{
			if (OnSave != null)
				OnSave(this, e);
		}

		/// <summary>
		/// Occurs when a connection is required to use DVS Template Automation for Microsoft® Visual Studio®
		/// </summary>
		public event EventHandler OnConnectionRequired;
		/// <summary>
		/// Raises the OnConnectionRequired event of the IDEController component
		/// </summary>
		/// <param name="e">Argument for the event</param>
		internal void RaiseOnConnectionRequired(EventArgs e)
		{
			if (OnConnectionRequired != null)
				OnConnectionRequired(this, e);
		}

		/// <summary>
		/// Closes the IDE. Is called when retiring an AddIn
		/// </summary>
		/// <param name="CloseMode">Save mode</param>
		/// <returns>True for success, false for failure. In success cases this is the last call of the AddIn</returns>
		public bool Close(EIDECloseMode CloseMode)
		{
			return m_AddInIDEEnvironment.CloseIDE(CloseMode);
		}

		/// <summary>
		/// Saves the Visual Studio Solution
		/// </summary>
		/// <param name="JalnevoProjectIsSaving">Field says whether the Jalnevo project is saving</param>
		public void Save(bool JalnevoProjectIsSaving)
		{
			m_AddInIDEEnvironment.Save(JalnevoProjectIsSaving);
		}

		/// <summary>
		/// Builds Solution
		/// </summary>
		public void Build()
		{
			m_AddInIDEEnvironment.Build();
		}

		/// <summary>
		/// Brings the IDE to front if it is not visible
		/// </summary>
		/// <returns>True if IDE has been set visible, else false</returns>
		public bool IDE_Visible()
		{
			return m_AddInIDEEnvironment.IDE_Visible();
		}

		/// <summary>
		/// Registers a new connection to an external CID. This connection is unregistered (that is, closed), if a new connection is requested or
		/// the Jalnevo Project with the CID-reference is closed
		/// </summary>
		/// <param name="ExternalCID">The CID-object saved in the external CID-datastore.</param>
		public void SetExternalCID(Zendelor.DCID.Interop.CID ExternalCID)
		{
			m_AddInIDEEnvironment.SetExternalCID(ExternalCID);
		}


		/// <summary>
		/// Traverses the current project and finds the class inherited from RuleHandlerBase / DataScriptApplication / ImportApplication / etc.
		/// </summary>
		/// <returns>Class reference including linkage to its project item.</returns>
		public CodeClassLocation GetAddInClassInCode()
		{
			CodeClassLocation retCCLoc = null;
			ProjectItems prItems = null;
			// Only the first project of the solution is searched; Projects.Item is 1-based, so 1
			// is the first entry, and other projects are never looked at.
			Utils.CallIDEWithRetryLogic(delegate() { prItems = Solution.Projects.Item(1).ProjectItems; });

			// Items are searched in collection order and the first match wins, so with several
			// qualifying classes the earliest one found is returned.
			foreach (ProjectItem curProjectItem in prItems)
			{
				retCCLoc = FindAddInClassInProjectItem(curProjectItem);

				if (retCCLoc != null)
					break;
			}

			// Stays null when no item holds a class deriving from one of the four base names.
			return retCCLoc;
		}

		/// <summary>
		/// find class inherited from RuleHandlerBase / DataScriptApplication / ImportApplication / etc.
		/// </summary>
		/// <param name="curProjectItem">project item to check (maybe a folder to do a recoursive search)</param>
		/// <returns>references to the project item and the class if found, else null</returns>
		public CodeClassLocation FindAddInClassInProjectItem(ProjectItem curProjectItem)
		{
			CodeClassLocation codeClassLoc = null;
			string curProjectItemKind = "";
			// Each IDE property read goes through the retry helper because the COM calls into the
			// IDE may be rejected while it is busy.
			Utils.CallIDEWithRetryLogic(delegate() { curProjectItemKind = curProjectItem.Kind; });

			// Items of these two kinds carry no code model of their own and are searched
			// recursively through their children; every other item is inspected through its
			// FileCodeModel.
			if (curProjectItemKind == "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" ||
				curProjectItemKind == "{6BB5F8F0-4483-11D3-8BCF-00C04F8EC28C}")
			{
				ProjectItems curProjectItems = null;
				Utils.CallIDEWithRetryLogic(delegate() { curProjectItems = curProjectItem.ProjectItems; });

				foreach (ProjectItem curProjectSubItem in curProjectItems)
				{
					codeClassLoc = FindAddInClassInProjectItem(curProjectSubItem);

					// Stops at the first match in this subtree so that the caller sees the
					// earliest class in depth-first order.
					if (codeClassLoc != null)
						break;
				}
			}
			else
			{
				FileCodeModel curProjectItemFCM = null;
				Utils.CallIDEWithRetryLogic(delegate() { curProjectItemFCM = curProjectItem.FileCodeModel; });

				// Items with no code model, such as non-code files, yield null and are skipped.
				if (curProjectItemFCM != null)
				{
					CodeElements curProjItemsClCodeElems = null;
					Utils.CallIDEWithRetryLogic(delegate() { curProjItemsClCodeElems = curProjectItemFCM.CodeElements; });
					foreach (CodeElement curCodeElement in curProjItemsClCodeElems)
					{
						// This value is only a placeholder so the variable is assigned; it matches
						// neither the namespace branch nor the class branch if the read keeps
						// failing.
						vsCMElement ceKind = vsCMElement.vsCMElementAssignmentStmt;
						Utils.CallIDEWithRetryLogic(
							delegate() { ceKind = curCodeElement.Kind; }
						);
						// Only classes directly inside a top-level namespace are checked; nested
						// namespaces and nested classes are not searched.
						if (ceKind == vsCMElement.vsCMElementNamespace)
						{
							CodeElements nsChildren = null;
							Utils.CallIDEWithRetryLogic(
								delegate() { nsChildren = curCodeElement.Children; }
							);
							foreach (CodeElement ce in nsChildren)
							{
								vsCMElement ceKind_child = vsCMElement.vsCMElementAssignmentStmt;
								Utils.CallIDEWithRetryLogic(
									delegate() { ceKind_child = ce.Kind; }
								);
								if (ceKind_child == vsCMElement.vsCMElementClass)
								{
									// The delegate is built once per class and handed to the retry
									// helper, so a retried attempt reruns the same assignment.
									Utils.RetryActionDelegate compareAndSetDelegate = null;
									CodeClass cl = null;
									Utils.CallIDEWithRetryLogic(
										delegate() { cl = (CodeClass)ce; }
									);

									CodeElements clBases = null;
									Utils.CallIDEWithRetryLogic(
										delegate() { clBases = cl.Bases; }
									);
									// Prüft von allen Datadokumenten die Bases um die Klasse der Import, Export bzw. ScriptApp zu finden.
									foreach (CodeElement ceBase in clBases)
									{
										string ceBaseFullName = "";
										Utils.CallIDEWithRetryLogic(
											delegate() { ceBaseFullName = ceBase.FullName; }
										);

										// Matching is by exact full name of a direct base, so a
										// class that inherits one of these only through an
										// intermediate class is not found.
										if (ceBaseFullName == "Zendelor.AddIn.DataScriptApplication" ||
											ceBaseFullName == "Zendelor.AddIn.ImportApplication" ||
											ceBaseFullName == "Zendelor.AddIn.ExportApplication" ||
											ceBaseFullName == "Zendelor.AddIn.VerifyApplication")
										{
											if (compareAndSetDelegate == null)
											{
												compareAndSetDelegate = delegate()
												{
													codeClassLoc = new CodeClassLocation(curProjectItem, cl);
												};
											}
											Utils.CallIDEWithRetryLogic(compareAndSetDelegate);
											// One matching base is enough, so the remaining bases
											// are not read.
											break;
										}
									}
								}
								// Leaves the namespace as soon as a class matched; later
								// namespaces in the same file are still visited by the outer loop.
								if (codeClassLoc != null)
									break;
							}
						}
						// Handles classes declared outside any namespace, with the same base-name
						// rule as above.
						if (ceKind == vsCMElement.vsCMElementClass)
						{
							Utils.RetryActionDelegate compareAndSetDelegate = null;
							CodeClass cl = null;
							Utils.CallIDEWithRetryLogic(
								delegate() { cl = (CodeClass)curCodeElement; }
							);

							CodeElements clBases = null;
							Utils.CallIDEWithRetryLogic(
								delegate() { clBases = cl.Bases; }
							);
							// Prüft von allen Datadokumenten die Bases um die Klasse der Import, Export bzw. ScriptApp zu finden.
							foreach (CodeElement ceBase in clBases)
							{
								string ceBaseFullName = "";
								Utils.CallIDEWithRetryLogic(
									delegate() { ceBaseFullName = ceBase.FullName; }
								);

								if (ceBaseFullName == "Zendelor.AddIn.DataScriptApplication" ||
									ceBaseFullName == "Zendelor.AddIn.ImportApplication" ||
									ceBaseFullName == "Zendelor.AddIn.ExportApplication" ||
									ceBaseFullName == "Zendelor.AddIn.VerifyApplication")
								{
									if (compareAndSetDelegate == null)
									{
										compareAndSetDelegate = delegate()
										{
											codeClassLoc = new CodeClassLocation(curProjectItem, cl);
										};
									}
									Utils.CallIDEWithRetryLogic(compareAndSetDelegate);
									// A later top-level class that also matches overwrites this
									// result, because the outer loop does not stop here.
									break;
								}
							}
						}
					}
				}
			}
			// Null when neither this item nor any of its descendants holds a qualifying class.
			return codeClassLoc;
		}

	}

	/// <summary>
	/// Helper class to contain minimal references to a class in code
	/// </summary>
	public class CodeClassLocation
	{
		/// <summary>
		/// Keeps the containing item together with the class so callers can open or edit the file
		/// that declares it.
		/// </summary>
		public ProjectItem ProjectItem;
		public CodeClass CodeClass;

		public CodeClassLocation(ProjectItem projItem, CodeClass codeClass)
		{
			ProjectItem = projItem;
			CodeClass = codeClass;
		}
	}
}
