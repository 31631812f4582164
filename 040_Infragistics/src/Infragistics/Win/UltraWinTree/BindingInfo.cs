using System;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Connects a binding manager to the bound nodes of an <see cref="UltraTree"/> and keeps the active node and generated columns in sync with it.
    /// </summary>
    internal class BindingInfo : DisposableObject
    {
        private System.Windows.Forms.BindingManagerBase bindingManager;
        private BindingInfo parentBindingInfo;
        private UltraTree treeControl;
        private TreeNodesCollection boundRootNodesCollection;
        /// <summary>
        /// Band name this instance passes to its parent when asking it for its active node; null
        /// for a root instance.
        /// </summary>
        private string parentBandName;
        private string bandName;
        /// <summary>
        /// Snapshot of the data list's property descriptors, taken only in design mode; the column
        /// handlers compare it with a fresh snapshot and then replace it.
        /// </summary>
        private PropertyDescriptorInfo propertyDescriptorInfo;
        /// <summary>
        /// True while bindingManager_PositionChanged is assigning ActiveNode, so a position change
        /// raised by that assignment does not re-enter the handler.
        /// </summary>
        private bool inPositionChanged;

        /// <summary>
        /// Child constructor: a parent is required, and the bound root nodes collection stays null,
        /// which is what GetActiveNode and GetBoundRootNodesCollection test to decide whether to
        /// defer to the parent.
        /// </summary>
        public BindingInfo(UltraTree treeControl, System.Windows.Forms.BindingManagerBase bindingManager, BindingInfo parentBindingInfo, string parentBandName, string bandName)
        {
            if (parentBindingInfo == null)
                throw new ArgumentNullException("parentBindingInfo");

            this.Initialize(treeControl, bindingManager, parentBindingInfo, parentBandName, null, bandName);
        }

        /// <summary>
        /// Root constructor: there is no parent, and the given collection is where GetActiveNode
        /// looks up nodes by list position.
        /// </summary>
        public BindingInfo(UltraTree treeControl, System.Windows.Forms.BindingManagerBase bindingManager, TreeNodesCollection boundRootNodesCollection, string bandName)
        {
            if (boundRootNodesCollection == null)
                throw new ArgumentNullException("boundRootNodesCollection");

            this.Initialize(treeControl, bindingManager, null, null, boundRootNodesCollection, bandName);
        }


        public string BandName { get { return this.bandName; } }

        public System.Windows.Forms.BindingManagerBase BindingManager { get { return this.bindingManager; } }

        public BindingInfo ParentBindingInfo { get { return this.parentBindingInfo; } }

        public UltraTree TreeControl { get { return this.treeControl; } }

        /// <summary>
        /// For a root instance the node is looked up directly by the manager's Position. For a
        /// child, the parent's active node is found first; if its child nodes are grouped by band,
        /// the band node named childBandName is taken and its nodes are searched instead. Any
        /// missing link yields null. Example: parent manager at position 2 gives that row's node,
        /// and child manager at position 0 then gives the first bound child under it.
        /// </summary>
        public UltraTreeNode GetActiveNode(string childBandName)
        {
            UltraTreeNode node;
            if (this.boundRootNodesCollection != null)
            {
                node = this.boundRootNodesCollection.GetNodeFromListIndex(this.bindingManager.Position);
                return node;
            }

            // Recurses up the chain, and each level passes its own parentBandName so the parent
            // can pick the right band beneath its own parent.
            UltraTreeNode parentNode = this.ParentBindingInfo.GetActiveNode(this.parentBandName);
            if (parentNode == null)
                return null;

            TreeNodesCollection nodes = parentNode.Nodes;
            // When a node has several child bands, its Nodes hold one node per band and the data
            // rows sit one level lower.
            if (nodes.IsBandNodesCollection)
            {
                UltraTreeNode bandNodesNode = nodes.GetChildBandNode(childBandName);
                if (bandNodesNode == null)
                    return null;

                nodes = bandNodesNode.Nodes;
            }

            node = nodes.GetNodeFromListIndex(this.bindingManager.Position);
            return node;
        }

        /// <summary>
        /// Finds the specific column set. Ignores "Empty" column sets if the bandName is specified.
        /// </summary>
        private UltraTreeColumnSet FindColumnSet()
        {
            // Returns null when no set matches, and each column handler then does nothing.
            ColumnSetsCollection columnSets = this.TreeControl.ColumnSettings.ColumnSets;

            // If the band name is not specified, find the first "empty" column set.
            // 
            if (this.bandName == null || this.bandName.Length == 0)
            {
                int count = columnSets.Count;
                for (int i = 0; i < count; i++)
                {                    
                    UltraTreeColumnSet cs = columnSets[i];
                    if (cs.Key == null || cs.Key.Length == 0)
                        return cs;
                }
            }
            else
            {
                // With a band name, only the set whose key matches is used; an empty-keyed set is
                // not considered here.
                int index = columnSets.IndexOf(this.bandName);
                if (index >= 0)
                    return columnSets[index];
            }

            return null;
        }

        /// <summary>
        /// Walks up the parent chain until it reaches the root instance that owns the collection.
        /// </summary>
        internal TreeNodesCollection GetBoundRootNodesCollection()
        {
            if (this.boundRootNodesCollection != null)
                return this.boundRootNodesCollection;

            return this.parentBindingInfo.GetBoundRootNodesCollection();
        }


        private void Initialize(UltraTree treeControl, System.Windows.Forms.BindingManagerBase bindingManager, BindingInfo parentBindingInfo, string parentBandName, TreeNodesCollection boundRootNodesCollection, string bandName)
        {
            // Shared setup for both constructors; the tree and the binding manager must be
            // non-null.
            if (treeControl == null)
                throw new ArgumentNullException("treeControl");

            if (bindingManager == null)
                throw new ArgumentNullException("bindingManager");

            this.bandName = bandName;
            this.treeControl = treeControl;

            this.bindingManager = bindingManager;
            // Both handlers attached here are detached in OnDispose. The casts require the manager
            // to be a CurrencyManager; any other BindingManagerBase throws InvalidCastException.
            this.bindingManager.PositionChanged += new EventHandler(this.bindingManager_PositionChanged);
            ((CurrencyManager)this.bindingManager).ItemChanged += new ItemChangedEventHandler(this.bindingManager_ItemChanged);

            IBindingList dataList = ((CurrencyManager)this.bindingManager).List as IBindingList;
            // ListChanged is watched, and the descriptor snapshot taken, only for an IBindingList
            // in design mode, so column auto-generation happens only at design time.
            if (dataList != null && this.treeControl.IsDesignMode == true)
            {
                this.InitializePropertyDescriptorInfo();

                dataList.ListChanged += new ListChangedEventHandler(this.dataList_ListChanged);
            }

            this.parentBandName = parentBandName;
            this.parentBindingInfo = parentBindingInfo;

            this.boundRootNodesCollection = boundRootNodesCollection;
        }

        private void InitializePropertyDescriptorInfo()
        {
            PropertyDescriptorCollection allPropertyDescriptors = this.bindingManager.GetItemProperties();
            this.propertyDescriptorInfo = this.treeControl.PropertyDescriptorManager.GetPropDescWrapper(allPropertyDescriptors);
        }

        private void bindingManager_PositionChanged(object sender, EventArgs e)
        {
            // Skips the update when synchronization is off, when this handler is already running,
            // while the tree's inSetBindingManagerPosition flag is set, or at design time.
            if (this.treeControl.SynchronizeCurrencyManager == true &&
                this.inPositionChanged == false && 
                this.treeControl.inSetBindingManagerPosition == false &&
                this.treeControl.IsDesignMode == false)
            {
                try
                {
                    // Set before assigning ActiveNode because that assignment can move the
                    // position again; the finally block clears it even if the assignment throws.
                    this.inPositionChanged = true;
                    this.treeControl.ActiveNode = this.GetActiveNode(this.bandName);	
                }
                finally
                {
                    this.inPositionChanged = false;
                }
            }
        }

        private void bindingManager_ItemChanged(object sender, ItemChangedEventArgs e)
        {
            // Only the root instance reacts; child instances ignore item changes.
            if (this.boundRootNodesCollection != null)
            {
                // If the listIndex is -1, the the data itself has changed (ie. brand new binding source 
                // specified for an existing object (which is tree control's DataSource property in most
                // cases)) - in which case the bound nodes should be recreated.
                if (e.Index == -1)
                {
                    this.boundRootNodesCollection.SetBoundNodesDirty(true, true);
                }

                // Forces the tree's UI elements to be rebuilt so the changed item is redrawn.
                this.treeControl.UIElement.DirtyChildElements();
            }
        }

        private void dataList_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Added support for autogenerating columns.
            // 
            switch (e.ListChangedType)
            {
                // Row-level changes need no column work here.
                case ListChangedType.Reset:
                case ListChangedType.ItemAdded:
                case ListChangedType.ItemDeleted:
                case ListChangedType.ItemMoved:
                case ListChangedType.ItemChanged:
                    // Just do nothing.
                    break;
                case ListChangedType.PropertyDescriptorAdded:
                    this.dataList_PropertyDescriptorAdded(e);
                    break;
                case ListChangedType.PropertyDescriptorDeleted:
                    this.dataList_PropertyDescriptorDeleted(e);
                    break;
                case ListChangedType.PropertyDescriptorChanged:
                    this.dataList_PropertyDescriptorChanged(e);
                    break;
            }			
        }

        internal void dataList_PropertyDescriptorAdded(ListChangedEventArgs e)
        {	
            if (this.TreeControl.ColumnSettings != null && this.TreeControl.ColumnSettings.AutoGenerateColumnSets == true)
            {
                // Example: an old snapshot of Name, Age and a new one of Name, Age, City yields
                // City, and a City column is generated unless the set already has one. With no old
                // snapshot, every new descriptor counts as added.
                UltraTreeColumnSet columnSet = this.FindColumnSet();
                if (columnSet != null)
                {
                    // The old snapshot must be read before InitializePropertyDescriptorInfo
                    // replaces the field.
                    PropertyDescriptorInfo oldDescriptors = this.propertyDescriptorInfo;
                    this.InitializePropertyDescriptorInfo();
                    PropertyDescriptorInfo newDescriptors = this.propertyDescriptorInfo;

                    PropertyDescriptor[] addedDescriptors = PropertyDescriptorInfo.FindDifferentPropertyDescriptors(newDescriptors, oldDescriptors);
                    if (addedDescriptors != null)
                    {
                        foreach (PropertyDescriptor propertyDescriptor in addedDescriptors)
                        {
                            if (columnSet.Columns.Exists(propertyDescriptor.Name) == false)
                            {
                                UltraTreeNodeColumn column = TreeUtils.GenerateColumn(propertyDescriptor);
                                columnSet.Columns.Add(column);
                            }
                        }
                    }
                }
            }
        }

        private void dataList_PropertyDescriptorChanged(ListChangedEventArgs e)
        {
            if (this.TreeControl.ColumnSettings != null && this.TreeControl.ColumnSettings.AutoGenerateColumnSets == true)
            {
                UltraTreeColumnSet columnSet = this.FindColumnSet();
                if (columnSet != null)
                {
                    PropertyDescriptorInfo oldDescriptors = this.propertyDescriptorInfo;                    

                    // Update the header text of the columns whose property name have changed.
                    // 
                    // --------------------------------------------------------------------------
                    if (null != oldDescriptors)
                    {
                        // Runs before the refresh because OriginalPropNames on the old snapshot
                        // holds each descriptor's name as it was when that snapshot was built. A
                        // descriptor whose Name now differs was renamed, so the column under the
                        // old name is regenerated from it; for example, a column keyed Qty whose
                        // descriptor now reads Quantity.
                        foreach ( PropertyDescriptor pd in oldDescriptors.PropertyDescriptorCollection )
                        {
                            string oldName = (string)oldDescriptors.OriginalPropNames[pd];
                            if ( pd.Name != oldName )
                            {
                                int colIndex = columnSet.Columns.IndexOf( oldName );
                                if ( colIndex >= 0 )
                                    TreeUtils.GenerateColumn( pd, columnSet.Columns[colIndex] );
                            }
                        }
                    }
                    // --------------------------------------------------------------------------

                    this.InitializePropertyDescriptorInfo();
                    PropertyDescriptorInfo newDescriptors = this.propertyDescriptorInfo;

                    // Then every descriptor whose name, ignoring case, is in both snapshots has
                    // its column regenerated, picking up type or other changes.
                    PropertyDescriptor[] modifiedDescriptors = PropertyDescriptorInfo.FindSamePropertyDescriptors(newDescriptors, oldDescriptors);
                    if (modifiedDescriptors != null)
                    {
                        foreach (PropertyDescriptor propertyDescriptor in modifiedDescriptors)
                        {
                            int index = columnSet.Columns.IndexOf(propertyDescriptor.Name);
                            if (index >= 0)
                            {
                                TreeUtils.GenerateColumn(propertyDescriptor, columnSet.Columns[index]);
                            }
                        }
                    }
                }
            }
        }

        private void dataList_PropertyDescriptorDeleted(ListChangedEventArgs e)
        {
            if (this.TreeControl.ColumnSettings != null && this.TreeControl.ColumnSettings.AutoGenerateColumnSets == true)
            {
                UltraTreeColumnSet columnSet = this.FindColumnSet();
                if (columnSet != null)
                {
                    PropertyDescriptorInfo oldDescriptors = this.propertyDescriptorInfo;                    
                    this.InitializePropertyDescriptorInfo();
                    PropertyDescriptorInfo newDescriptors = this.propertyDescriptorInfo;

                    // The arguments are reversed from the add case, giving descriptors in the old
                    // snapshot but not the new one. Example: old Name, Age, City and new Name, Age
                    // removes the City column if the set has one.
                    PropertyDescriptor[] deletedDescriptors = PropertyDescriptorInfo.FindDifferentPropertyDescriptors(oldDescriptors, newDescriptors);
                    if (deletedDescriptors != null)
                    {
                        foreach (PropertyDescriptor propertyDescriptor in deletedDescriptors)
                        {
                            int index = columnSet.Columns.IndexOf(propertyDescriptor.Name);
                            if (index >= 0)
                            {
                                UltraTreeNodeColumn column = columnSet.Columns[index];
                                columnSet.Columns.Remove(column);
                            }
                        }
                    }
                }
            }
        }

        #region Cleanup Code

        /// <summary>
        /// Detaches the handlers attached in Initialize; the design-mode test mirrors the one
        /// there, so the ListChanged handler is removed only when it was added.
        /// </summary>
        protected override void OnDispose()
        {
            this.bindingManager.PositionChanged -= new EventHandler(this.bindingManager_PositionChanged);
            ((CurrencyManager)this.bindingManager).ItemChanged -= new ItemChangedEventHandler(this.bindingManager_ItemChanged);

            IBindingList dataList = ((CurrencyManager)this.bindingManager).List as IBindingList;
            if (dataList != null && this.treeControl.IsDesignMode == true)
            {
                dataList.ListChanged -= new ListChangedEventHandler(this.dataList_ListChanged);
            }
        }

        #endregion Cleanup Code
    }
}
