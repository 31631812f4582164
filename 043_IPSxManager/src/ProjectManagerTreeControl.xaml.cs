/*
 * Hosts the tree of users, groups and activities and supplies the drop rules for it. The
 * constructor records itself in the static Current field and routes the tree's add, remove and
 * selection events to ProjectManagerHelper. The static CanDrop callbacks first check the type of
 * the dragged object, then CanDropOn hit-tests the drop point through Current and refuses pairs
 * that are already linked or not among the three supported pairings. OnDrop performs the matching
 * link: a user into a group, a group membership onto a user, or a group into an activity's
 * authorized groups.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxManager
{
    /// <summary>
    /// Logique d'interaction pour ProjectManagerTreeControl.xaml
    /// </summary>
	public partial class ProjectManagerTreeControl : UserControl
	{
        #region Properties
        // Using a DependencyProperty as the backing store for SelectedData.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty SelectedDataProperty = DependencyProperty.Register("SelectedData", typeof(IHierarchicalData), typeof(ProjectManagerTreeControl), new FrameworkPropertyMetadata(null));
        /// <summary>
        /// Holds the last constructed instance; CanDropOn hit-tests through it, so with several
        /// trees only the newest is tested, and with none every drop is refused.
        /// </summary>
        public static ProjectManagerTreeControl Current;
        #endregion

        #region Constructor
        public ProjectManagerTreeControl()
        {
			Current = this;
            InitializeComponent();
            Tree.SelectionMode = SelectionModalities.Single;
            Tree.OnAddObject += new AddObjectEventHandler(Tree_OnAddObject);
            Tree.OnRemoveObject += new RemoveObjectEventHandler(Tree_OnRemoveObject);
            Tree.SelectionsChanged += new SelectionsChangedEventHandler(Tree_SelectionChanged);
        }
        #endregion

        #region PublicMethods
        void Tree_OnAddObject(object sender, RoutedEventContainerArgs<IHierarchicalData> e)
        {
            // The event data is not passed on; AddElement is called without arguments.
            ProjectManagerHelper.AddElement();
        }

        void Tree_OnRemoveObject(object sender, RoutedEventContainerArgs<IHierarchicalData> e)
        {
            ProjectManagerHelper.DeleteElement();
        }

        public IHierarchicalData SelectedData
        {
            get { return (IHierarchicalData)GetValue(SelectedDataProperty); }
            set { SetValue(SelectedDataProperty, value); }
        }
        private void Tree_SelectionChanged(object sender, SelectionsChangedEventArgs e)
        {
            ProjectManagerHelper.ChangeSelection(e);
        }

        public static Func<SimpleDropInfo, bool> CanDropOnUserCallback
        {
            get { return CanDropOnUser; }
        }
        /// <summary>
        /// Only a dragged Group gets past this check to the shared hit test; anything else is
        /// refused at once.
        /// </summary>
        static bool CanDropOnUser(SimpleDropInfo info)
        {
            if (info.CurrentObject as Group == null)
                return false;
            return CanDropOn(info);
        }

        public static Func<SimpleDropInfo, bool> CanDropOnGroupCallback
        {
            get { return CanDropOnGroup; }
        }
        static bool CanDropOnGroup(SimpleDropInfo info)
        {
            // Only a dragged User gets past this check to the shared hit test.
            if (info.CurrentObject as User == null)
                return false;
            return CanDropOn(info);
        }
        public static Func<SimpleDropInfo, bool> CanDropOnActivityCallback
        {
            get { return CanDropOnActivity; }
        }
        static bool CanDropOnActivity(SimpleDropInfo info)
        {
            // Same Group-only check as CanDropOnUser before the shared hit test.
            if (info.CurrentObject as Group == null)
                return false;
            return CanDropOn(info);
        }
        public static Func<SimpleDropInfo, bool> CanNotDropOnCallback
        {
            get { return CanNotDropOn; }
        }
        static bool CanNotDropOn(SimpleDropInfo info)
        {
            return false;
        }
        static bool CanDropOn(SimpleDropInfo info)
		{
			if (Current == null) {
				return false;
			}
            // Hits the drop target container of Current at the drop position, not this instance.
            var current = SimpleDragHelper.GetDropTargetContainer(ProjectManagerTreeControl.Current, null).InputHitTest(info.DropPosition);
            IHierarchicalData dropped = info.CurrentObject as IHierarchicalData;
            // When nothing is hit, the hit element is not a FrameworkElement, or its DataContext
            // is not hierarchical data, the method falls through to true and allows the drop.
            if (current != null && current is FrameworkElement)
            {
                var _element = (FrameworkElement)current;
                if (_element.DataContext is IHierarchicalData)
                {
                    IHierarchicalData element = _element.DataContext as IHierarchicalData;
                    // Each supported pairing is refused when the link already exists, and any
                    // other pairing, such as a user on a user or a user on an activity, is refused
                    // outright.
                    if (dropped is User && element is Group)
                    {
                        // Example: a User whose Id is already in the Group's Members returns
                        // false, so a duplicate membership is not offered.
                        if ((element as Group).Members.Contains(((HierarchicalData)(dropped as User)).Id))
                            return false;
                    }
                    else if (dropped is Group && element is User)
                    {
                        if ((element as User).Memberships.Contains(((HierarchicalData)(dropped as Group)).Id))
                            return false;
                    }
                    else if (dropped is Group && element is Activity)
                    {
                        if ((element as Activity).AuthorizedGroupRefs.Contains(((HierarchicalData)(dropped as Group)).Id))
                            return false;
                    }
                    else
                        return false;
                }
            }
            return true;
        }

        bool OnDrop(SimpleDropInfo info)
        {
            IHierarchicalData dropped = info.CurrentObject as IHierarchicalData;
            if (dropped == null)
                return false;
            // Unlike CanDropOn, the hit test runs on this control itself rather than on the drop
            // target container.
            var current = this.InputHitTest(info.DropPosition);
            // IsSubclassOf is false for an element whose type is exactly FrameworkElement, so such
            // an element is skipped.
            if (current != null && current.GetType().IsSubclassOf(typeof(FrameworkElement)))
            {
                var _element = current as FrameworkElement;
                if (_element.DataContext is IHierarchicalData)
                {
                    IHierarchicalData element = _element.DataContext as IHierarchicalData;
                    // Dropping an object on an item of the same type does nothing and returns
                    // false.
                    if (info.CurrentObject.GetType().Equals(element.GetType()))
                        return false;                    
                    if (dropped is User && element is Group)
                    {
                        // The user and group pairings go through ProjectManagerHelper, while the
                        // activity pairing edits AuthorizedGroupRefs directly.
                        ProjectManagerHelper.AddUserToGroup(element as Group, dropped as User);
                    }
                    else if(dropped is Group && element is User)
                    {
                        ProjectManagerHelper.AddGroupMembershipToUser(element as User, dropped as Group);                        
                    }
                    else if (dropped is Group && element is Activity)
                    {
                        var droppedGroup = dropped as Group;
                        var elementAct = element as Activity;
                        // The Id is added only when it is absent, so repeated drops of the same
                        // group leave one entry.
                        if(!elementAct.AuthorizedGroupRefs.Contains(droppedGroup.Id))
                            elementAct.AuthorizedGroupRefs.Add(droppedGroup.Id);
                    }
                }
            }
            // Returns true even when no link was made, for example when the hit test misses or the
            // pairing is not supported.
            return true;
        }
        #endregion
    }
}
