/*
 * Shows, as a tree, which event handlers and constraint handlers exist in the add-in project's
 * code, and lets the user add, open and remove them through the Visual Studio automation model
 * (EnvDTE). In page mode the tree is built from the templates, pages and documents of
 * DataSingleton.Host.m_CID; in any other mode it is built from the add-in's base application
 * class. A candidate event is a public method of a base handler type that carries the event
 * attribute, and it is listed only when the matching code class has a member of that name. Each
 * context-menu action edits the code, then calls UpdateSubTree to rebuild the selected element and
 * falls back to UpdateConfig for a full rebuild. A full rebuild restores the previous selection by
 * its path.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using EnvDTE;

namespace DVSTAInProcessHost
{
    /// <summary>
    /// Every menu action reads _EventTree.SelectedNode rather than the menu item that was clicked.
    /// EventTree_NodeMouseClick therefore selects the node under the pointer on a right click, so
    /// that the action applies to the node whose menu was opened.
    /// </summary>
    public class ScriptExplorer : UserControl
    {
        // data
        private ContextMenuStrip m_CategoryMenu = null;  		// category, e.g. "Document templates", "Region templates"
        /// <summary>
        /// Shared by element nodes and by the top-level "Page - global" and application nodes. Its
        /// "Add handler" entry is filled each time it opens, not here.
        /// </summary>
        private ContextMenuStrip m_ElementMenu = null;			// document template, region template, page global, page individual, SuperDoc Element:  Batch, Unit, Document
        private ContextMenuStrip m_EventMenu = null;			// element event
        /// <summary>
        /// Attached to each "Constraints" child node. That node carries its element's TreeNodeData,
        /// and "Add constraint" passes it on to ConstraintForm.
        /// </summary>
        private ContextMenuStrip m_ConstraintsMenu = null;		// element constraints
		private ContextMenuStrip m_ConstraintMenu = null;		// element constraint
		/// <summary>
		/// Keys in this list are the strings assigned to ImageKey and SelectedImageKey throughout
		/// the class, so renaming a key here requires the same change wherever it is assigned.
		/// </summary>
		private ImageList m_TreeImageList = null;
 		private System.ComponentModel.IContainer components;
        /// <summary>
        /// Every node is added with its key equal to its text. This lets ContainsKey and the string
        /// indexer walk a FullPath split into names. If two children of one parent share a name,
        /// the indexer returns the first match.
        /// </summary>
        private TreeView _EventTree;
		/// <summary>
		/// Marquee bar that is visible only while UpdateConfig rebuilds the tree. ShowBusyState
		/// also toggles it.
		/// </summary>
		private ProgressBar _UpdateProgressBar;

        public ScriptExplorer()
        {
            // Must run first because it creates _EventTree and _UpdateProgressBar; the assignment
            // of ImageList below would fail on a null tree.
            InitializeComponent();
            // save reference
            DataSingleton.m_ScriptExplorer = this;
			
		// create treeview image list
            m_TreeImageList = new ImageList();
            m_TreeImageList.Images.Add("DocumentTemplates", DVSTAInProcessHost.Properties.Resources.DocumentTemplates);
            m_TreeImageList.Images.Add("DocumentTemplate", DVSTAInProcessHost.Properties.Resources.DocumentTemplate);
            m_TreeImageList.Images.Add("DocumentDefinitions", DVSTAInProcessHost.Properties.Resources.DocumentDefinitions);
            m_TreeImageList.Images.Add("DocumentDefinition", DVSTAInProcessHost.Properties.Resources.DocumentDefinition);
            m_TreeImageList.Images.Add("Constraints", DVSTAInProcessHost.Properties.Resources.Constraints);
            m_TreeImageList.Images.Add("ValidatingConstraint", DVSTAInProcessHost.Properties.Resources.ValidatingConstraint);
            // The key is "GeneratingConstraint", which matches the constraint type handled in
            // AddElementWithEventsToTree, while the bitmap comes from the DerivingConstraint
            // resource.
            m_TreeImageList.Images.Add("GeneratingConstraint", DVSTAInProcessHost.Properties.Resources.DerivingConstraint);
            m_TreeImageList.Images.Add("RegionTemplates", DVSTAInProcessHost.Properties.Resources.RegionTemplates);
            m_TreeImageList.Images.Add("RegionTemplate", DVSTAInProcessHost.Properties.Resources.RegionTemplate);
            m_TreeImageList.Images.Add("Event", DVSTAInProcessHost.Properties.Resources.Event);
            _EventTree.ImageList = m_TreeImageList;
            
		// create context menus
			
		// category (e.g. "Document templates") context menu
            m_CategoryMenu = new ContextMenuStrip();
			// All five menus wire their "Refresh overview" item to the same MenuRefreshView_Click,
			// so every refresh is a full rebuild.
			ToolStripItem refreshItem = m_CategoryMenu.Items.Add("Refresh overview");
            refreshItem.Click += new System.EventHandler(MenuRefreshView_Click);

        	// element context menu
            m_ElementMenu = new ContextMenuStrip();
            // The submenu starts empty. CtxMenuAddHandler_DropDownOpening builds its items from
            // the selected node each time it opens.
            ToolStripDropDownButton subMenu = new ToolStripDropDownButton("Add handler");
            subMenu.DropDownOpening += new EventHandler(CtxMenuAddHandler_DropDownOpening);
            m_ElementMenu.Items.Add(subMenu);
            m_ElementMenu.Items.Add(new ToolStripSeparator());
            refreshItem = m_ElementMenu.Items.Add("Refresh overview");
            refreshItem.Click += new System.EventHandler(MenuRefreshView_Click);
			    
			// element event context menu
            m_EventMenu = new ContextMenuStrip();
            // The refreshItem variable is reused for every item; only the Click wiring on each
            // item matters.
            refreshItem = m_EventMenu.Items.Add("Remove handler");
            refreshItem.Click += new System.EventHandler(MenuRemoveHandler_Click);
            m_EventMenu.Items.Add(new ToolStripSeparator());
            refreshItem = m_EventMenu.Items.Add("Refresh overview");
            refreshItem.Click += new System.EventHandler(MenuRefreshView_Click);

			// constraints context menu
            m_ConstraintsMenu = new ContextMenuStrip();
            refreshItem = m_ConstraintsMenu.Items.Add("Add constraint");
            refreshItem.Click += new System.EventHandler(MenuAddConstraint_Click);
            m_ConstraintsMenu.Items.Add(new ToolStripSeparator());
            refreshItem = m_ConstraintsMenu.Items.Add("Refresh overview");
            refreshItem.Click += new System.EventHandler(MenuRefreshView_Click);
			
			// constraint context menu
            m_ConstraintMenu = new ContextMenuStrip();
            // Removing a constraint uses the same code path as removing an event handler, through
            // MenuRemoveConstraint_Click.
            refreshItem = m_ConstraintMenu.Items.Add("Remove constraint");
            refreshItem.Click += new System.EventHandler(MenuRemoveConstraint_Click);
            m_ConstraintMenu.Items.Add(new ToolStripSeparator());
            refreshItem = m_ConstraintMenu.Items.Add("Refresh overview");
            refreshItem.Click += new System.EventHandler(MenuRefreshView_Click);
			
		}

        private void ScriptExplorer_SizeChanged(object sender, EventArgs e)
        {
        }


		///////////////////////////////////////////////////////////////
		// CONTEXT MENU EVENT HANDLERS
		///////////////////////////////////////////////////////////////

		///<summary>
		/// Fill "Add handler" submenu for elements,
		/// add menu items for the new event handlers which can be added for selected element.
		///</summary>
		private void CtxMenuAddHandler_DropDownOpening(object sender, EventArgs e)
        {   
			// A new ToolStripDropDown is assigned on every opening, so items from an earlier
			// opening are dropped and the list always reflects the code as it is now.
			ToolStripDropDownButton subMenu = (ToolStripDropDownButton)sender;
			ToolStripDropDown	dropDown = new ToolStripDropDown();
            subMenu.DropDown = dropDown;

			if ( DataSingleton.Host.m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.e_Page )
			{
				// add page handlers
				TreeNode 	selectedNode = _EventTree.SelectedNode;
				// In page mode, every node that carries m_ElementMenu has a TreeNodeData tag, set
				// in AddElementWithEventsToTree or for the "Page - global" node. The cast
				// therefore finds data.
				TreeNodeData selectedNodeData = (TreeNodeData)selectedNode.Tag;
				string 		selectedNodeName = selectedNodeData.ElemName;
				// The base handler type depends on both the handler type and the element name, and
				// its public methods are the candidate events.
				Type 		baseHandlerType = Utils.GetBaseHandlerType( selectedNodeData.HandlerType, selectedNodeName );
				// iterate methods of base handler class
				MethodInfo[] methodInfos = baseHandlerType.GetMethods();
				// GetMethods returns public methods only, including inherited ones, so a candidate
				// event must be public on the base type or one of its ancestors.
				foreach ( MethodInfo methodInfo in methodInfos )
				{
					// copy attributes of method
					Attribute[] attributes = (Attribute[])methodInfo.GetCustomAttributes( true );
					// check if method has X4DEvent attribute
					foreach ( Attribute attribute in attributes )
					{
						// The attribute's exact type is compared, so an attribute that merely
						// derives from the event attribute is not treated as a candidate.
						if ( attribute.GetType() == typeof(Zendelor.AddIn.X4DEventAttribute) )
						{
							// Events flagged onlyOnGlobalPage are offered only on the node whose
							// text is "Page - global". The continue moves on to the method's next
							// attribute, which for a method with a single event attribute skips
							// that method.
							if ( selectedNode.Text != "Page - global" && ((Zendelor.AddIn.X4DEventAttribute)attribute).onlyOnGlobalPage )
							{
								// skip this method
								continue;
							}
							// add new menu item if event doesn't exist yet (it's not in the config file yet)
							if ( !Utils.DoesHandlerExist( selectedNodeData.HandlerType, selectedNodeData.ElemName, methodInfo.Name, baseHandlerType ) )
							{
								// The button text is the method name, and CtxMenuAddHandler_Click
								// reads it back as the event name. The Tag carries the element
								// whose handler class receives the new method.
								ToolStripButton button = new ToolStripButton( methodInfo.Name );
								button.Click += new System.EventHandler(CtxMenuAddHandler_Click);
								button.Tag = selectedNodeData;
								dropDown.Items.Add( button );
							}
						}
					}
				}
			}
			else
			{
				// add application handlers
				Type baseApplicationType = Utils.GetBaseApplicationType( DataSingleton.Host.m_AddInType );
				// iterate methods of base application class
				MethodInfo[] methodInfos = baseApplicationType.GetMethods();
				foreach ( MethodInfo methodInfo in methodInfos )
				{
					// copy attributes of method
					Attribute[] attributes = (Attribute[])methodInfo.GetCustomAttributes( true );
					// check if method has X4DEvent attribute
					foreach ( Attribute attribute in attributes )
					{
						// Application mode uses the same exact-type attribute test, but applies no
						// onlyOnGlobalPage filter.
						if ( attribute.GetType() == typeof(Zendelor.AddIn.X4DEventAttribute) )
						{
							// attribute found
							// add new menu item if event doesn't exist yet (it's not in the config file yet)
							if ( !Utils.DoesApplicationEventExist( DataSingleton.Host.m_AddInType, methodInfo.Name, baseApplicationType ) )
							{
								// No Tag is set here, because the application branch of
								// CtxMenuAddHandler_Click never reads one.
								ToolStripButton button = new ToolStripButton( methodInfo.Name );
								button.Click += new System.EventHandler(CtxMenuAddHandler_Click);
								dropDown.Items.Add( button );
							}
						}
					}
				}
			}
		}
		
		
		///<summary>
		/// The user clicked on a handler in the "Add handler" submenu.
		/// Insert an event handler of the base handler class into the code class;
		/// Convert the method signatures into the specific document and region types.
		///</summary>
		private void CtxMenuAddHandler_Click(object sender, EventArgs e)
        {	
			ToolStripButton handlerButton = (ToolStripButton)sender;
			string			eventName = handlerButton.Text;
			bool 			eventExists = false;
			Type 			baseHandlerType;
			string 			language;
			CodeFunction	codeFunction;
			CodeClassLocation baseHandlerClass;
			
			// Opening an undo context makes the added method and the inserted override keyword
			// undo as a single step. The finally block closes it even when an exception is thrown.
			DataSingleton.Host.m_HostAdapter.DTE.UndoContext.Open( "Insert handler", false ); 
			try
			{
				eventName = handlerButton.Text;
				// The project's CodeModel.Language identifier selects the C# or VB branch below;
				// any other value throws.
				language = DataSingleton.Host.m_HostAdapter.Project.CodeModel.Language;
				
				if ( DataSingleton.Host.m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.e_Page )
				{
					// This is the element data stored on the button by
					// CtxMenuAddHandler_DropDownOpening.
					TreeNodeData addinHandler = (TreeNodeData)handlerButton.Tag;
					// element
					baseHandlerType = Utils.GetBaseHandlerType( addinHandler.HandlerType, addinHandler.ElemName );
					
					// get location of the code for the base handler class
					baseHandlerClass = Utils.GetHandlerClassInCode(
						addinHandler.HandlerType, addinHandler.ElemName,
						baseHandlerType,
						true );
				}
				else
				{
					// application
					baseHandlerType = Utils.GetBaseApplicationType( DataSingleton.Host.m_AddInType );

					// The application code class is found by the full name of the base application
					// type.
					baseHandlerClass = Utils.GetAddInClassInCode( baseHandlerType.FullName );
				}
				
				// insert handler into code
				if ( baseHandlerClass != null )
				{
					CodeClass	codeClass = baseHandlerClass.CodeClass;
					
					// check if code class already implements this event
					if ( language == "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}" )	// C#
					{
						// check if code class already implements an event with this name
						eventExists = false;
						// Every child of the class is compared by name, not only functions, so a
						// field or property with the event's name also blocks insertion.
						foreach ( CodeElement element in codeClass.Children )
						{
							if ( element.Name == eventName )
							{
								eventExists = true;
								break;
							}
						}
							
						if ( eventExists )
						{
							MessageBox.Show( "An handler method " + eventName + " for " + codeClass.Name + " already exists" );
						}
						else
						{
							// add empty function to CodeClass
							MethodInfo baseMethodInfo = baseHandlerType.GetMethod( eventName );
							if ( baseMethodInfo.ReturnParameter.ParameterType.Name == "Void" )
							{
								// methode returns void type -> use type name instead of full name
								codeFunction = codeClass.AddFunction( eventName, vsCMFunction.vsCMFunctionSub, vsCMTypeRef.vsCMTypeRefVoid, -1, vsCMAccess.vsCMAccessPublic, null );
							}
							else
							{
								// The return type is written with its full name, for example
								// System.String, so the generated code does not depend on using
								// directives.
								codeFunction = codeClass.AddFunction( eventName, vsCMFunction.vsCMFunctionFunction, baseMethodInfo.ReturnParameter.ParameterType.FullName, -1, vsCMAccess.vsCMAccessPublic, null );
							}
							foreach ( ParameterInfo parameterInfo in baseMethodInfo.GetParameters() )
							{
								// Parameters are appended in their declared order, with full type
								// names, because position -1 adds each one at the end of the list.
								codeFunction.AddParameter( parameterInfo.Name, parameterInfo.ParameterType.FullName, -1 );
							}
							
							// move EditPoint after "public"
							TextPoint 	startPoint = codeFunction.GetStartPoint( vsCMPart.vsCMPartHeader );
							EditPoint	editPoint = startPoint.CreateEditPoint();
							editPoint.CharRight( "public ".Length );
							
							// insert "override "
							editPoint.Insert( "override " );
						}
					}
					else if ( language == "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}" )	// VB
					{
						// does the code class already implement an event with this name?
						eventExists = false;
						foreach ( CodeElement element in codeClass.Children )
						{
							if ( element.Name == eventName )
							{
								eventExists = true;
								break;
							}
						}
							
						if ( eventExists )
						{
							MessageBox.Show( "An handler method " + eventName + " for " + codeClass.Name + " already exists" );
						}
						else
						{
							// add empty function to CodeClass
							MethodInfo baseMethodInfo = baseHandlerType.GetMethod( eventName );
							if ( baseMethodInfo.ReturnParameter.ParameterType.Name == "Void" )
							{
								// methode returns void type -> use type name instead of full name
								codeFunction = codeClass.AddFunction( eventName, vsCMFunction.vsCMFunctionSub, vsCMTypeRef.vsCMTypeRefVoid, -1, vsCMAccess.vsCMAccessPublic, null );
							}
							else if ( baseMethodInfo.ReturnParameter.ParameterType.FullName.EndsWith( "[]" ) )
							{
								// return type is array -> VB wants it without brackets -> remove "[]"
								codeFunction = codeClass.AddFunction( eventName, vsCMFunction.vsCMFunctionFunction, 
									baseMethodInfo.ReturnParameter.ParameterType.FullName.Replace( "[]", "()" ) /* vbType */, -1, vsCMAccess.vsCMAccessPublic, null );
							}
							else
							{
								codeFunction = codeClass.AddFunction( eventName, vsCMFunction.vsCMFunctionFunction, baseMethodInfo.ReturnParameter.ParameterType.FullName, -1, vsCMAccess.vsCMAccessPublic, null );
							}
							foreach ( ParameterInfo parameterInfo in baseMethodInfo.GetParameters() )
							{
								codeFunction.AddParameter( parameterInfo.Name, parameterInfo.ParameterType.FullName, -1 );
							}
							
							// move EditPoint after "Public"
							TextPoint 	startPoint = codeFunction.GetStartPoint( vsCMPart.vsCMPartHeader );
							EditPoint	editPoint = startPoint.CreateEditPoint();
							// As in the C# branch, this moves 7 characters past "Public " and
							// inserts the keyword, giving "Public overrides Function ..." or
							// "Public overrides Sub ...".
							editPoint.CharRight( "Public ".Length );
							
							// insert "overrides "
							editPoint.Insert( "overrides " );
						}
					}
					else
					{
						// The throw passes through the finally block, which closes the undo
						// context. It then leaves the click handler without reaching the tree
						// refresh below.
						throw new Exception( "AddIn has unsupported language " + language + ", only C# and VB.Net are supported" );
					}
						
					// show code class location in editor
					TextSelection selection = Utils.ShowCodeClassLocationInEditor( baseHandlerClass );

					// move to function
					{
						{
							// The member is looked up again by name. When the handler already
							// existed, the message box has been shown and this step then moves the
							// editor to the existing member.
							CodeElement createdCodeElement = null;
							foreach ( CodeElement element in codeClass.Children )
							{
								if ( element.Name == eventName )
								{
									createdCodeElement = element;
									break;
								}
							}
							
							// These three moves do not extend the selection and end with the caret
							// at the member's start. The next two moves select just the method
							// name.
							selection.MoveToPoint( codeClass.StartPoint, false );
							selection.MoveToPoint( createdCodeElement.EndPoint, false );
							selection.MoveToPoint( createdCodeElement.StartPoint, false );
							
							// select name of method
							codeFunction = (CodeFunction)createdCodeElement;
							selection.MoveToPoint( codeFunction.GetStartPoint( vsCMPart.vsCMPartName ), false );
							selection.MoveToPoint( codeFunction.GetEndPoint( vsCMPart.vsCMPartName ), true );
						}
					}
				}
			}
			catch ( Exception exception )
			{
				// Rethrows to the caller once the finally block has closed the undo context.
				throw exception;
			}
			finally
			{
				DataSingleton.Host.m_HostAdapter.DTE.UndoContext.Close();
			}

			// update config file
			if ( !UpdateSubTree( eventName, true ) )
			{
				// sub tree not found -> update whole tree
				UpdateConfig( eventName );
			}
        }

		///<summary>
		/// Enable or disable busy state of script explorer.
		///</summary>
		///<param name="busy">new new state</param>
		public void ShowBusyState( bool busy )
		{
			// Guards calls made before InitializeComponent has created the bar.
			if ( _UpdateProgressBar == null )
					return;
			_UpdateProgressBar.Visible = busy;
		}
		
        
		///<summary>
        /// Update TreeNode View.
		/// The previously selected node is selected again; the node newNodeName below it will be expanded.
		///</summary>
 		public void UpdateConfig( string newNodeName )
		{	
			// The selected path is captured before Nodes.Clear, because it is the only way to find
			// the same node again in the rebuilt tree.
			string selectedPath = String.Empty;
			
			// create tree from config file
			try
			{
				if ( _EventTree.SelectedNode != null )
				{
					// FullPath joins node texts with PathSeparator, which defaults to a backslash,
					// for example "Document templates\Invoice\OnLoad".
					selectedPath = _EventTree.SelectedNode.FullPath;
				}

				_UpdateProgressBar.Visible = true;
				
				// clear event tree
				_EventTree.BeginUpdate();
				_EventTree.Nodes.Clear();
				
                if ( DataSingleton.Host.m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.e_Page )
                {
					// check requirements -- CID must exist
					if ( DataSingleton.Host.m_CID == null )
					{
						return;
					}
					
				  
					// add docTemplates category
					TreeNode docTemplatesNode = _EventTree.Nodes.Add( "Document templates", "Document templates" );
					docTemplatesNode.ContextMenuStrip = m_CategoryMenu;
					docTemplatesNode.ImageKey = "DocumentTemplates";
					docTemplatesNode.SelectedImageKey = docTemplatesNode.ImageKey;
					// foreach document template
					foreach ( Zendelor.DCID.Interop.IDocumentTemplate currDocumentTemplate in DataSingleton.Host.m_CID.DocumentTemplates )
					{
                        // DoEvents lets the window repaint and the marquee animate while a long
                        // list of elements is added.
                        AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_DocumentTemplate, currDocumentTemplate.Name, docTemplatesNode, false );
					    System.Windows.Forms.Application.DoEvents();
					}
					
					// add regionTemplates category
					TreeNode regionTemplatesNode = _EventTree.Nodes.Add( "Region templates", "Region templates" );
					regionTemplatesNode.ContextMenuStrip = m_CategoryMenu;
					regionTemplatesNode.ImageKey = "RegionTemplates";
					regionTemplatesNode.SelectedImageKey = regionTemplatesNode.ImageKey;
					
					// foreach region template
					foreach ( Zendelor.DCID.Interop.IRegionTemplate currRegionTemplate in DataSingleton.Host.m_CID.RegionTemplates )
					{
                        AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_RegionTemplate, currRegionTemplate.Name, regionTemplatesNode, false );
					    System.Windows.Forms.Application.DoEvents();
					}

                    // global pages group
                    TreeNode pagesGroup = _EventTree.Nodes.Add( "Page - global", "Page - global" );
                    // "Page - global" is itself an element node with an empty element name. Its
                    // events are added inline below, not through AddElementWithEventsToTree, so it
                    // gets no Constraints node.
                    pagesGroup.Tag = new TreeNodeData( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, "");
                    pagesGroup.ContextMenuStrip = m_ElementMenu;
                    pagesGroup.ImageKey = "DocumentDefinition";
                    pagesGroup.SelectedImageKey = pagesGroup.ImageKey;

                    // add handlers for global pages
                    Type 			baseHandlerType = Utils.GetBaseHandlerType( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, "" );
                    CodeClassLocation definitionCodeClass = Utils.GetHandlerClassInCode( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, "", baseHandlerType, false );
                    if ( definitionCodeClass != null )
                    {
                        // iterate methods of base handler class
                        MethodInfo[] methodInfos = baseHandlerType.GetMethods();
                        foreach ( MethodInfo methodInfo in methodInfos )
                        {
                            // copy attributes of method
                            Attribute[] attributes = (Attribute[])methodInfo.GetCustomAttributes( true );
                            // check if method has X4DEvent attribute
                            foreach ( Attribute attribute in attributes )
                            {
                                // An event is listed only when the method carries the event
                                // attribute and a member of that name exists in the handler class.
                                // An event the user has not yet implemented is therefore not
                                // shown.
                                if ( attribute.GetType() == typeof(Zendelor.AddIn.X4DEventAttribute) &&
                                     Utils.DoesHandlerExistInCodeClass( definitionCodeClass.CodeClass, methodInfo.Name ) )
                                {
                                    // attribute found
                                    // create TreeNode
                                    TreeNode eventNode = pagesGroup.Nodes.Add( methodInfo.Name, methodInfo.Name );
                                    // On event nodes, ElemName holds the method name, not the
                                    // element's name. Removal and double-click use it to find the
                                    // method in code.
                                    eventNode.Tag = new TreeNodeData( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, methodInfo.Name );
                                    eventNode.ContextMenuStrip = m_EventMenu;
                                    eventNode.ImageKey = "Event";
                                    eventNode.SelectedImageKey = eventNode.ImageKey;
                                }
                            }
                        }
                    }

                    // add pages category
                    TreeNode pagesCategory = _EventTree.Nodes.Add( "Pages - individual", "Pages - individual" );
                    pagesCategory.ContextMenuStrip = m_CategoryMenu;
                    pagesCategory.ImageKey = "DocumentDefinition";
                    pagesCategory.SelectedImageKey = pagesCategory.ImageKey;
                    // foreach page
                    foreach ( Zendelor.DCID.Interop.IPage currPage in DataSingleton.Host.m_CID.Pages )
                    {
                        // Each individual page is registered with the e_PageGlobal handler type
                        // and the page's own name, so its handler class is looked up by that name.
                        AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, currPage.Name, pagesCategory, false );
					    System.Windows.Forms.Application.DoEvents();
                    }
					
                    // add docDefinitions category
                    TreeNode docDefinitionsNode = _EventTree.Nodes.Add( "Document definitions", "Document definitions" );
                    docDefinitionsNode.ContextMenuStrip = m_CategoryMenu;
                    docDefinitionsNode.ImageKey = "DocumentDefinitions";
                    docDefinitionsNode.SelectedImageKey = docDefinitionsNode.ImageKey;
					
                    // foreach document definition
                    foreach ( Zendelor.DCID.Interop.IDocument currDocument in DataSingleton.Host.m_CID.Documents )
                    {
                        AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_Document, currDocument.Name, docDefinitionsNode, false );
					    System.Windows.Forms.Application.DoEvents();
                    }
					
					// add SuperDocs category
					TreeNode superDocsNode = _EventTree.Nodes.Add( "SuperDocs", "SuperDocs" );
					superDocsNode.ContextMenuStrip = m_CategoryMenu;
					superDocsNode.ImageKey = "DocumentTemplates";
					superDocsNode.SelectedImageKey = superDocsNode.ImageKey;
					// add Batch, Unit and Document
				    AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_SuperDoc, "Batch", superDocsNode, false );
				    AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_SuperDoc, "Unit", superDocsNode, false );
				    AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType.e_SuperDoc, "Document", superDocsNode, false );
					
					// select and expand sub tree
					if ( !String.IsNullOrEmpty( selectedPath ) )
					{
						// find name of node to select
						TreeNodeCollection createNodes = _EventTree.Nodes;
						TreeNode lastNode = null;
						// The walk splits the old path, for example "Document
						// templates\Invoice\OnLoad" into three names. It descends while each name
						// exists, expanding each node it finds, and stops at the first missing
						// name. lastNode ends as the deepest match.
						string[] nodeNames = selectedPath.Split( _EventTree.PathSeparator.ToCharArray() );
						foreach ( string nodeName in nodeNames )
						{	
							if ( !createNodes.ContainsKey( nodeName ) )
								break;
							lastNode = createNodes[nodeName];
							lastNode.Expand();
							createNodes = lastNode.Nodes;
						}
						
						// expand sub tree with new handler
						if ( !String.IsNullOrEmpty( newNodeName ) && createNodes.ContainsKey( newNodeName ) )
						{
							lastNode = createNodes[newNodeName];
							lastNode.Expand();
						}
						
						// select selected node
						if ( lastNode != null )
						{	
							_EventTree.SelectedNode = lastNode;
						}
					}
					
				    System.Windows.Forms.Application.DoEvents();
					
				}
				else				
				{
					// create "Application events" category
					TreeNode addinEventsNode = _EventTree.Nodes.Add( DataSingleton.Host.m_AddInType.ToString(), DataSingleton.Host.m_AddInType.ToString() );
					addinEventsNode.ContextMenuStrip = m_ElementMenu;
					addinEventsNode.ImageKey = "DocumentDefinition";
					addinEventsNode.SelectedImageKey = addinEventsNode.ImageKey;
				
					// find file containing the AddIn class
					Type baseApplicationType = Utils.GetBaseApplicationType( DataSingleton.Host.m_AddInType );
					CodeClassLocation eventCodeClass = Utils.GetAddInClassInCode( baseApplicationType.FullName );
					
					if ( eventCodeClass != null )
					{
						// iterate methods of base application class
						MethodInfo[] methodInfos = baseApplicationType.GetMethods();
						foreach ( MethodInfo methodInfo in methodInfos )
						{
							// copy attributes of method
							Attribute[] attributes = (Attribute[])methodInfo.GetCustomAttributes( true );
							// check if method has X4DEvent attribute
							foreach ( Attribute attribute in attributes )
							{
								if ( attribute.GetType() == typeof(Zendelor.AddIn.X4DEventAttribute) &&
									 Utils.DoesHandlerExistInCodeClass( eventCodeClass.CodeClass, methodInfo.Name ) )
								{
									// attribute found
									// create TreeNode
									TreeNode eventNode = addinEventsNode.Nodes.Add( methodInfo.Name, methodInfo.Name );
									// In application mode, removal and double-click read the
									// node's Text, not this tag.
									eventNode.Tag = new TreeNodeData( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, methodInfo.Name );
									eventNode.ContextMenuStrip = m_EventMenu;
									eventNode.ImageKey = "Event";
									eventNode.SelectedImageKey = eventNode.ImageKey;
								}
							}
						}
					}
					
					// The root is always expanded, because application mode has no selection
					// restore.
					addinEventsNode.Expand();
				}
			}
			catch ( Exception exception )
			{
				// Errors are reported and not rethrown, so the tree may stay partly built until
				// the next refresh.
				Trace.WriteLine( "ScriptExplorer.UpdateConfig() error: " + exception.Message );
				MessageBox.Show( "ScriptExplorer.UpdateConfig() error: " + exception.Message );
			}
			finally
			{
				// resume control update
				_EventTree.EndUpdate();
				// Hides the bar shown at the start, including after the early return and after
				// errors.
				_UpdateProgressBar.Visible = false;
			}
		}
		
		///<summary>Update only currently selected sub tree nodes</summary>
		///<param name="newNodeName">Name of a newly created handler node which should be selected
		///							after this method call.</param>
 		///<param name="addItem">if true, a new node will be added to tree (the newNodeName is required)
		///						 if false, the current node will be updated and newNodeName is ignored</param>
		///<return>true if sub tree view change has been done successfully, otherwise false.</return>
		private bool UpdateSubTree( string newNodeName, bool addItem )
		{
			// extract path
			if ( DataSingleton.Host.m_AddInType != Zendelor.AddIn.AddInManager.EAddInType.e_Page )
			{
				// Partial refresh exists only in page mode; callers respond to false with a full
				// UpdateConfig.
				return false;
			}
				
			string selectedPath = string.Empty;
			try
			{
				if ( _EventTree.SelectedNode != null )
				{
					selectedPath = _EventTree.SelectedNode.FullPath;
				}
				// With nothing selected there is no subtree to refresh, so the caller falls back
				// to a full rebuild.
				if ( string.IsNullOrEmpty( selectedPath ) )
				{
					Trace.WriteLine( "==> UpdateSubTree returns false" );
					return false;
				}
				
				// get handler type from config and
				// get collection of child nodes
				TreeNodeCollection createNodes = _EventTree.Nodes;
				TreeNode lastNode = null;
				// expand sub tree
				string[] nodeNames = selectedPath.Split( _EventTree.PathSeparator.ToCharArray() );
				// Same path walk as in UpdateConfig: lastNode ends as the deepest node that still
				// exists along the selected path.
				foreach ( string nodeName in nodeNames )
				{	
					if ( !createNodes.ContainsKey( nodeName ) )
						break;
					lastNode = createNodes[nodeName];
					lastNode.Expand();
					createNodes = lastNode.Nodes;
				}
				if ( lastNode == null )
				{
					return false;
				}
				
				// refresh currently selected sub tree
				if ( lastNode != null && lastNode.Tag as TreeNodeData != null )
				{
					// After a removal, the selected node is the removed event or constraint node,
					// so the node to rebuild is its parent. For example, removing OnLoad under
					// Invoice makes Invoice the node to rebuild.
					if ( !addItem )
					{
						// update
						lastNode = lastNode.Parent;
						if ( lastNode != null )
						{
							Trace.WriteLine( string.Format("==> Selected node: {0}.", lastNode.Text) );
						}
					}
					if ( lastNode == null )
					{
						return false;
					}
					// The "Constraints" node shares its element's tag but is not the element
					// itself. Stepping to its parent rebuilds the whole element, both after adding
					// a constraint from "Constraints" and after removing one from under it.
					if ( lastNode.Text == "Constraints" )
					{
						lastNode = lastNode.Parent;
					}
					if ( lastNode == null )
					{
						return false;
					}
					TreeNodeData selectedNodeData = lastNode.Tag as TreeNodeData;
					// Passing true makes AddElementWithEventsToTree clear this node's children and
					// refill them in place, keeping the node and its position.
					AddElementWithEventsToTree( selectedNodeData.HandlerType, selectedNodeData.ElemName, lastNode, true );
				}
					
				// expand sub tree
				createNodes = _EventTree.Nodes;
				lastNode = null;
				foreach ( string nodeName in nodeNames )
				{	
					if ( !createNodes.ContainsKey( nodeName ) )
						break;
					lastNode = createNodes[nodeName];
					lastNode.Expand();
					createNodes = lastNode.Nodes;
				}

				// expand sub tree with new handler
				if ( addItem && !string.IsNullOrEmpty( newNodeName ) &&
					createNodes != null && createNodes.ContainsKey( newNodeName ) )
				{
					lastNode = createNodes[newNodeName];
					lastNode.Expand();
				}
				
				// select selected node
				if ( lastNode != null )
				{	
					_EventTree.SelectedNode = lastNode;
				}
				
				// Returns true after a successful walk even when the tag check above skipped the
				// rebuild.
				return true;
			}
			catch ( Exception exception )
			{
				// Any exception is only traced; returning false makes the caller rebuild the whole
				// tree.
				Trace.WriteLine( exception.ToString() );
			}
			return false;
		}
		
		
        ///<summary>
		/// Add element and all known events to TreeView.
		///</summary>
        private void AddElementWithEventsToTree( Zendelor.AddIn.EDataHandlerType handlerType, 
			                                     string elementName, TreeNode parentNode, bool update )
        {
			// create node for the element if it's necessary
			TreeNode elementNode = parentNode;
			// With update false, a new child keyed by elementName is created. With update true,
			// parentNode is the element node itself and its children are cleared.
			if ( !update )
			{
				elementNode = parentNode.Nodes.Add( elementName, elementName );
			}
			else
			{
				// remove all handlers
				elementNode.Nodes.Clear();
			}
			// The tag is set again even on update, so the node keeps the handler type and element
			// name used for every later lookup.
			elementNode.Tag = new TreeNodeData( handlerType, elementName );
			elementNode.ContextMenuStrip = m_ElementMenu;
			// set image
			switch ( handlerType )
			{
			case Zendelor.AddIn.EDataHandlerType.e_Document:
				elementNode.ImageKey = "DocumentDefinition";
				break;
			case Zendelor.AddIn.EDataHandlerType.e_DocumentTemplate:
				elementNode.ImageKey = "DocumentTemplate";
				break;
			case Zendelor.AddIn.EDataHandlerType.e_RegionTemplate:
				elementNode.ImageKey = "RegionTemplate";
				break;
			case Zendelor.AddIn.EDataHandlerType.e_PageGlobal:
				elementNode.ImageKey = "DocumentDefinition";
				break;
			case Zendelor.AddIn.EDataHandlerType.e_SuperDoc:
				elementNode.ImageKey = "DocumentTemplate";
				break;
			}
			elementNode.SelectedImageKey = elementNode.ImageKey;
			
			// find code class containing the data handler of the element
			Type baseHandlerType = Utils.GetBaseHandlerType( handlerType, elementName );
			// A null result means the element has no handler class yet. The element node is then
			// shown without events, and without constraints for types that have them.
			CodeClassLocation eventCodeClass = Utils.GetHandlerClassInCode( handlerType, elementName, baseHandlerType, false );
            
			if ( eventCodeClass != null )
			{
				// iterate methods of base handler class
				MethodInfo[] methodInfos = baseHandlerType.GetMethods();
				foreach ( MethodInfo methodInfo in methodInfos )
				{
					// copy attributes of method
					Attribute[] attributes = (Attribute[])methodInfo.GetCustomAttributes( true );
					// check if method has X4DEvent attribute
					foreach ( Attribute attribute in attributes )
					{
						// The same filter as for global pages: an event is listed only when the
						// attribute is present and the method exists in the code class.
						if ( attribute.GetType() == typeof(Zendelor.AddIn.X4DEventAttribute) &&
							 Utils.DoesHandlerExistInCodeClass( eventCodeClass.CodeClass, methodInfo.Name ) )
						{
							// attribute found
							// create TreeNode
							TreeNode eventNode = elementNode.Nodes.Add( methodInfo.Name, methodInfo.Name );
							eventNode.Tag = new TreeNodeData( handlerType, methodInfo.Name );
							eventNode.ContextMenuStrip = m_EventMenu;
							eventNode.ImageKey = "Event";
							eventNode.SelectedImageKey = eventNode.ImageKey;
						}
					}
				}
			}
			
			// only documents and document templates have constraints
			if ( handlerType != Zendelor.AddIn.EDataHandlerType.e_Document &&
				 handlerType != Zendelor.AddIn.EDataHandlerType.e_DocumentTemplate  )
			{
				return;
			}
			
			// add constraints node
			TreeNode constraintsNode = elementNode.Nodes.Add( "Constraints", "Constraints" );
			// This tag equals the element's own data, which ConstraintForm receives through
			// MenuAddConstraint_Click.
			constraintsNode.Tag = new TreeNodeData( handlerType, elementName );
			constraintsNode.ContextMenuStrip = m_ConstraintsMenu;
			constraintsNode.ImageKey = "Constraints";
			constraintsNode.SelectedImageKey = constraintsNode.ImageKey;
			
			// add constraints
			if ( eventCodeClass != null )
			{
				// iterate methods
				foreach ( CodeElement className in eventCodeClass.CodeClass.Children )
				{
					if ( className.Kind != vsCMElement.vsCMElementFunction )
						continue;
						
					CodeFunction method = (CodeFunction)className;
					
					// iterate attributes of function
					foreach ( CodeElement attributeName in method.Attributes ) 
					{
						CodeAttribute codeAttribute = (CodeAttribute)attributeName;
						// The attribute's FullName from the code model is compared with the
						// attribute type's full name.
						if ( codeAttribute.FullName == typeof( Zendelor.AddIn.X4DConstraintHandlerAttribute ).FullName )
						{
							// The attribute's argument text must hold at least two comma-separated
							// arguments. For example, "\"Total\",
							// EConstraintType.ValidatingConstraint" gives the name Total and the
							// type text EConstraintType.ValidatingConstraint.
							string constraintName = codeAttribute.Value.Split(',')[0].Trim().Replace( "\"", "" );
							string constraintType = codeAttribute.Value.Split(',')[1].Trim();
							
							// found constraint
							TreeNode constraintHandler = constraintsNode.Nodes.Add( constraintName, constraintName );
							// The constraint node's tag holds the method's name, so "Remove
							// constraint" deletes that method.
							constraintHandler.Tag = new TreeNodeData( handlerType, method.Name );
							constraintHandler.ContextMenuStrip = m_ConstraintMenu;
							// Only these two exact spellings are recognised. Any other form of the
							// argument, such as one with a namespace prefix, falls to the Event
							// icon.
							if ( constraintType == "EConstraintType.ValidatingConstraint" )
							{
								constraintHandler.ImageKey = "ValidatingConstraint";
							}
							else if ( constraintType == "EConstraintType.GeneratingConstraint" )
							{
								constraintHandler.ImageKey = "GeneratingConstraint";
							}
							else 
							{
								constraintHandler.ImageKey = "Event";
							}
							constraintHandler.SelectedImageKey = constraintHandler.ImageKey;
						}
					}
				}
			}
		}
        
		/// <summary>
		/// A double-click opens the code behind the node. An event or constraint node selects its
		/// method's body; an element node or the "Page - global" node selects its class body.
		/// Category nodes and Constraints nodes open nothing.
		/// </summary>
		private void EventTree_NodeMouseDoubleClick( object sender, TreeNodeMouseClickEventArgs e )
		{
			// get selected event node
			TreeNode eventNode = _EventTree.SelectedNode;
			CodeClassLocation eventClass = null;
			string visualStudioEventHandlerName = "";
			bool fireEventHandler = false;
			
		    if ( DataSingleton.Host.m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.e_Page )
		    {
				// search code class containing code of the event
				TreeNodeData nodeData = (TreeNodeData)eventNode.Tag;
				TreeNode 	elemNode = eventNode.Parent;
				// A node with a tagged parent is an event node, or a constraint node under its
				// Constraints node, so the method name comes from its own tag. A node whose parent
				// has no tag is an element under a category, so its own tag locates the class.
				if ( elemNode != null && eventNode.Text != "Constraints" )
				{
					TreeNodeData elemNodeData = (TreeNodeData)elemNode.Tag;
					if ( elemNodeData != null )
					{
						Type baseHandlerType = Utils.GetBaseHandlerType( elemNodeData.HandlerType, elemNodeData.ElemName );
						eventClass = Utils.GetHandlerClassInCode(
										elemNodeData.HandlerType, elemNodeData.ElemName,
										baseHandlerType, false );
						if ( eventClass != null )
						{
							fireEventHandler = true;
						}
							
						// event node
						visualStudioEventHandlerName = nodeData.ElemName;
					}
					else
					{
						// template
						Type baseHandlerType = Utils.GetBaseHandlerType( nodeData.HandlerType, nodeData.ElemName );
						eventClass = Utils.GetHandlerClassInCode(
										nodeData.HandlerType, nodeData.ElemName,
										baseHandlerType, false );
						if ( eventClass != null )
						{
							fireEventHandler = true;
						}
					}
				}
				else if ( elemNode == null && nodeData != null && nodeData.HandlerType == Zendelor.AddIn.EDataHandlerType.e_PageGlobal )
				{
                    // global pages handler
					Type baseHandlerType = Utils.GetBaseHandlerType( Zendelor.AddIn.EDataHandlerType.e_PageGlobal, "" );
					eventClass = Utils.GetHandlerClassInCode(
									Zendelor.AddIn.EDataHandlerType.e_PageGlobal, "",
									baseHandlerType, false );
					if ( eventClass != null )
					{
						fireEventHandler = true;
					}
				}
			}
			else
			{
				// application
				Type baseApplicationType = Utils.GetBaseApplicationType( DataSingleton.Host.m_AddInType );
				// The root application node has no parent and selects the class. Its children
				// carry the method name in their text.
				eventClass = Utils.GetAddInClassInCode( baseApplicationType.FullName );
				// application event node
				if ( eventNode.Parent != null )
				{
					visualStudioEventHandlerName = e.Node.Text;
				}
				// Always true in application mode, so a missing AddIn class leads to the warning
				// below.
				fireEventHandler = true;
			}
			
			if ( fireEventHandler )
			{
				if ( eventClass == null )
				{
			        System.Windows.Forms.MessageBox.Show( "Warning: Handler class can't be found in the code!" );
					return;
				}
					
				// get active document
				DTE dte = DataSingleton.Host.m_HostAdapter.DTE;
				// The code view is opened if it is not open yet, so that ProjectItem.Document is
				// available for activation.
				if ( !eventClass.ProjectItem.get_IsOpen( Constants.vsViewKindCode ) )
				{
					Window textWindow = eventClass.ProjectItem.Open( Constants.vsViewKindCode );
					textWindow.Visible = true;
				}
				Document document = eventClass.ProjectItem.Document;
				document.Activate();
				TextSelection textSelection = (TextSelection)document.Selection;

					
				// select code class
				if ( String.IsNullOrEmpty( visualStudioEventHandlerName ) )
				{
					// select code class
					CodeClass selectedClass = eventClass.CodeClass;
					// These three moves do not extend the selection and leave the caret at the
					// class start. The two moves that follow select the class body.
					textSelection.MoveToPoint( selectedClass.StartPoint, false );
					textSelection.MoveToPoint( selectedClass.EndPoint, false );
					textSelection.MoveToPoint( selectedClass.StartPoint, false );
					
					// select body of the class
					textSelection.MoveToPoint( selectedClass.GetStartPoint( vsCMPart.vsCMPartBody ), false );
					textSelection.MoveToPoint( selectedClass.GetEndPoint( vsCMPart.vsCMPartBody ), true );
					return;
				}
					
				// search element
				CodeElement targetElement = null;
				CodeClass targetClass = eventClass.CodeClass;
				// Only functions are matched, so a non-method member with the same name is not
				// chosen.
				foreach ( CodeElement className in targetClass.Children )
				{
					if ( className.Kind != vsCMElement.vsCMElementFunction )
						continue;
							
					// search handler with specified name
					if ( className.Name == visualStudioEventHandlerName )
					{
						targetElement = className;
						break;
					}
				}
					
				if ( targetElement == null )
				{
			        System.Windows.Forms.MessageBox.Show( "Warning: Function " + visualStudioEventHandlerName + " can't be found in the code!" );
					return;
				}
						
				// select code class
				textSelection.MoveToPoint( targetClass.StartPoint, false );
				textSelection.MoveToPoint( targetElement.EndPoint, false );
				textSelection.MoveToPoint( targetElement.StartPoint, false );
					
				// select body of the class
				CodeFunction handlerFunction = (CodeFunction)targetElement;
				// Moving to the body start and then extending to the body end selects the method's
				// body.
				textSelection.MoveToPoint( handlerFunction.GetStartPoint( vsCMPart.vsCMPartBody ), false );
				textSelection.MoveToPoint( handlerFunction.GetEndPoint( vsCMPart.vsCMPartBody ), true );
			}
		}

        private void EventTree_NodeMouseClick( object sender, System.Windows.Forms.TreeNodeMouseClickEventArgs e )
        {
            // Left clicks select a node by themselves; a right click is routed here so that the
            // node under the pointer becomes SelectedNode before its context menu runs.
            if (e.Button == MouseButtons.Right)
            {
                // select node at position of the mousepointer
                TreeNode selectedNode = _EventTree.SelectedNode;
                if ( selectedNode != e.Node )
                {
                    _EventTree.SelectedNode = e.Node;
                }
            }
        }

        private void MenuRemoveHandler_Click( object sender, System.EventArgs e )
        {
			CodeClassLocation   eventCodeClass = null;
			TreeNode    		eventTreeNode = _EventTree.SelectedNode;
			string      		undoEventName = "";
			Type				baseHandlerType = null;
            
			if ( DataSingleton.Host.m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.e_Page )
			{
				// remove element event
				TreeNode		parentTreeNode = eventTreeNode.Parent;
				TreeNodeData 	eventTreeNodeData = (TreeNodeData)eventTreeNode.Tag;
				// For an event node, the parent is its element; for a constraint node, it is the
				// Constraints node. Both carry the element's data, so the same class lookup serves
				// both.
				TreeNodeData 	parentTreeNodeData = (TreeNodeData)parentTreeNode.Tag;
				
				// The method to delete is the event node's ElemName, for example OnLoad, or a
				// constraint handler's method name.
				undoEventName = eventTreeNodeData.ElemName;

                // Find file containing the data handler of the element
				baseHandlerType = Utils.GetBaseHandlerType(
					parentTreeNodeData.HandlerType, parentTreeNodeData.ElemName);

                eventCodeClass = Utils.GetHandlerClassInCode(
					parentTreeNodeData.HandlerType, parentTreeNodeData.ElemName,
					baseHandlerType, false );
			}
			else
			{
				// remove application event
				// Find file containing the AddIn class
				baseHandlerType = Utils.GetBaseApplicationType( DataSingleton.Host.m_AddInType );
				// Application event nodes carry the method name in their text.
				undoEventName = eventTreeNode.Text;
			
				eventCodeClass = Utils.GetAddInClassInCode( baseHandlerType.FullName );
			}
			
			if ( eventCodeClass == null )
			{
				System.Windows.Forms.MessageBox.Show( "Error: Handler class can't be found in the code!" );
				return;
			}
			
			
			// remove method handler from class
			CodeClass			handlerClass = eventCodeClass.CodeClass;
			CodeElement 		handlerElement = null;
			foreach ( CodeElement className in handlerClass.Children )
			{
				// The first child whose name matches is removed, whatever kind of member it is.
				if ( className.Name == undoEventName )
				{
					handlerElement = className;
					break;
				}
			}
			// Even when the method is missing, the tree is refreshed below, so a stale node
			// disappears.
			if ( handlerElement == null )
			{
				System.Windows.Forms.MessageBox.Show( "Error: Event handler can't be found in the code!" );
			}
			else
			{
				// delete the event handler method
				handlerClass.RemoveMember( handlerElement );
			}
			
			// update config file
			if ( !UpdateSubTree( undoEventName, false ) )
			{
				// sub tree not found -> update whole tree
				UpdateConfig( undoEventName );
			}
        }
        
        private void MenuAddConstraint_Click( object sender, EventArgs e )
        {
            // get selected event node
			TreeNode eventNode = _EventTree.SelectedNode;
			// The selected node is the Constraints node, and its tag is the element's
			// TreeNodeData.
			TreeNodeData eventTreeNodeData = (TreeNodeData)eventNode.Tag;

			// show constraint dialog to open handler and user interface code
			if ( DataSingleton.Host.m_ConstraintForm != null )
			{
				// Any previous form is closed before a new one replaces it in the shared host
				// field.
				DataSingleton.Host.m_ConstraintForm.Close();
			}
			DataSingleton.Host.m_ConstraintForm = new ConstraintForm( DataSingleton.Host, eventTreeNodeData );
			// ShowDialog blocks until the form closes, so NewConstraintName is read only after the
			// user has finished.
			DataSingleton.Host.m_ConstraintForm.ShowDialog();
				
			// update config file
			if ( !UpdateSubTree( DataSingleton.Host.m_ConstraintForm.NewConstraintName, true ) )
			{
				// sub tree not found -> update whole tree
				UpdateConfig( DataSingleton.Host.m_ConstraintForm.NewConstraintName );
			}
        }
        
        private void MenuRemoveConstraint_Click( object sender, EventArgs e )
        {
			// remove constraint = remove event handler
			MenuRemoveHandler_Click( sender, e );
        }
        
        private void MenuRefreshView_Click( object sender, EventArgs e )
        {
			// An empty name skips the "expand new node" step in UpdateConfig, so only the previous
			// selection is restored.
			DataSingleton.Explorer.UpdateConfig( "" );
        }
        

        protected override void Dispose( bool disposing )
        {
            // Disposes the designer's components container when one exists, then lets the base
            // control dispose its children.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The tree fills the control. The marquee bar is anchored to the bottom, left and right,
        /// and starts hidden. It is added before the tree, which puts it in front of the tree in
        /// the z-order so it is visible over it.
        /// </summary>
        private void InitializeComponent()
		{
            this._EventTree = new System.Windows.Forms.TreeView();
			this._UpdateProgressBar = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// _EventTree
			// 
			this._EventTree.Dock = System.Windows.Forms.DockStyle.Fill;
			this._EventTree.Location = new System.Drawing.Point(0, 0);
			this._EventTree.Name = "_EventTree";
			this._EventTree.Size = new System.Drawing.Size(150, 150);
			this._EventTree.TabIndex = 0;
            this._EventTree.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.EventTree_NodeMouseDoubleClick);
            this._EventTree.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.EventTree_NodeMouseClick);
			// 
			// _UpdateProgressBar
			// 
			this._UpdateProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
			            | System.Windows.Forms.AnchorStyles.Right);
			this._UpdateProgressBar.Location = new System.Drawing.Point(17, 124);
			this._UpdateProgressBar.Name = "_UpdateProgressBar";
			this._UpdateProgressBar.Size = new System.Drawing.Size(118, 14);
			this._UpdateProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
			this._UpdateProgressBar.TabIndex = 1;
			this._UpdateProgressBar.Visible = false;
			// 
			// ScriptExplorer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this._UpdateProgressBar);
			this.Controls.Add(this._EventTree);
			this.Name = "ScriptExplorer";
			this.SizeChanged += new System.EventHandler(this.ScriptExplorer_SizeChanged);
			this.ResumeLayout(false);
		}
    }
}
