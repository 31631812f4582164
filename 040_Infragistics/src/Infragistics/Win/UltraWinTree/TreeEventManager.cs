using System.Diagnostics;
using System.Runtime.InteropServices;
using Infragistics.Shared;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// <see cref="UltraTree"/> event manager class. Enables/disables or determine if events are enabled for <see cref="UltraTree"/>.
    /// </summary>
    [ComVisible(true)]
    public class TreeEventManager : EventManagerBase
    {
        #region Private Members


        private UltraTree tree = null;
        #endregion Private Members

        #region Constructor
        /// <summary>
        /// Constructor for the event manager
        /// </summary>
        public TreeEventManager(UltraTree tree)
            : base((int)TreeEventIds.LastEventId)
        {
            // The base receives TreeEventIds.LastEventId. Every method here passes an id as its
            // int value, so ids must stay within that range.
            this.tree = tree;
        }
        #endregion Constructor

        #region Properties
        /// <summary>
        /// Returns the tree that the event manager is associated with.
        /// </summary>
        internal UltraTree Tree
        {
            get { return this.tree; }
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Returns whether or not the specified event is currently in progress. An event is
        /// in progress when its corresponding notification is being sent out which would be
        /// when an event subscriber is executing code within its event handler.
        /// </summary>
        /// <param name="eventid">The identifier of the event.</param>
        public bool InProgress(TreeEventIds eventid)
        {
            // Tracked by IncrementInProgress and DecrementInProgress, so those calls must stay
            // balanced for this to return to false.
            return base.InProgress((int)eventid);
        }

        /// <summary>
        /// Returns whether or not the specified event is enabled for the tree.
        /// </summary>
        /// <param name="eventid">The identifier of the event.</param>
        public bool IsEnabled(TreeEventIds eventid)
        {
            return base.IsEnabled((int)eventid);
        }

        /// <summary>
        /// Enables or disables the specified event for the tree.
        /// </summary>
        /// <param name="eventid">The identifier of the event.</param>
        /// <param name="enabled">Flag indicating whether an event should be fired.</param>
        public void SetEnabled(TreeEventIds eventid, bool enabled)
        {
            base.SetEnabled((int)eventid, enabled);
        }

        /// <summary>
        /// Returns whether or not all the events in the specified event group are currently enabled for the tree.
        /// </summary>
        /// <param name="group">The <see cref="EventGroups"/> enumeration value that identifies a group of events.</param>
        /// <remarks>
        /// <p class="body">If the specified <see cref="EventGroups"/> parameter is <b>AllEvents</b> then this
        /// method will return true only if all the events in the tree are enabled.</p>
        /// </remarks>
        public bool IsEnabled(EventGroups group)
        {
            // AllEvents uses the base's overall switch, while the Before and After groups test
            // only the ids in their own lists. An unknown value asserts in debug builds and
            // reports false.
            switch (group)
            {
                case EventGroups.AllEvents:
                    return this.AllEventsEnabled;
                case EventGroups.BeforeEvents:
                    return this.IsEnabled(this.BeforeEventIndexes);
                case EventGroups.AfterEvents:
                    return this.IsEnabled(this.AfterEventIndexes);
                default:
                    {
                        Debug.Assert(false, "Unexpected EventGroups");
                        return false;
                    }
            }
        }

        /// <summary>
        /// Enables or disables all the events in the specified event group.
        /// </summary>
        /// <param name="group">The <see cref="EventGroups"/> enumeration value that identifies a group of events.</param>
        /// <param name="enabled">Flag indicating whether the events in the specified event group should be fired.</param>
        public void SetEnabled(EventGroups group, bool enabled)
        {
            // An unknown value asserts in debug builds and changes nothing.
            switch (group)
            {
                case EventGroups.AllEvents:
                    this.AllEventsEnabled = enabled;
                    break;
                case EventGroups.BeforeEvents:
                    this.SetEnabled(this.BeforeEventIndexes, enabled);
                    break;
                case EventGroups.AfterEvents:
                    this.SetEnabled(this.AfterEventIndexes, enabled);
                    break;
                default:
                    Debug.Assert(false, "Unexpected EventGroups");
                    break;
            }
        }
        #endregion // Methods

        #region Private/Internal Properties and Methods

        #region Private Properties
        private int[] AfterEventIndexes
        {
            get
            {
                // Built on first use and stored in a static field, so every TreeEventManager
                // shares this list. Only the ids listed here are switched by the After group.
                if (afterEventIndexes == null)
                {
                    afterEventIndexes = new int[]{	(int)TreeEventIds.ActiveNodeChanged,
													 (int)TreeEventIds.AfterCheck,
													 (int)TreeEventIds.AfterCollapse,
													 (int)TreeEventIds.AfterCopy,
													 (int)TreeEventIds.AfterCut,
													 (int)TreeEventIds.AfterExclusiveColumnsSet,
													 (int)TreeEventIds.AfterExpand,
													 (int)TreeEventIds.AfterImageListChanged,
													 (int)TreeEventIds.AfterLabelEdit,
													 (int)TreeEventIds.AfterNodeActivated,
													 (int)TreeEventIds.AfterNodeDeactivated,
													 (int)TreeEventIds.AfterNodeUpdate,
													 (int)TreeEventIds.AfterSelect};
                }

                return afterEventIndexes;
            }
        }

        private int[] BeforeEventIndexes
        {
            get
            {
                // Built on first use and stored in a static field shared by every instance. Only
                // the ids listed here are switched by the Before group.
                if (beforeEventIndexes == null)
                {
                    beforeEventIndexes = new int[]{	(int)TreeEventIds.BeforeActiveNodeChanged,
													  (int)TreeEventIds.BeforeCheck,
													  (int)TreeEventIds.BeforeCollapse,
													  (int)TreeEventIds.BeforeCopy,
													  (int)TreeEventIds.BeforeCut,
													  (int)TreeEventIds.BeforeExpand,
													  (int)TreeEventIds.BeforeLabelEdit,
													  (int)TreeEventIds.BeforeNodeActivated,
													  (int)TreeEventIds.BeforeNodeDeactivated,
													  (int)TreeEventIds.BeforeNodesDeleted,
													  (int)TreeEventIds.BeforeNodeUpdate,
													  (int)TreeEventIds.BeforePaste,
													  (int)TreeEventIds.BeforeSelect };
                }

                return beforeEventIndexes;
            }
        }


		#endregion Private Properties	

		#region Misc

        internal void IncrementInProgress(TreeEventIds eventid)
        {
            // Each call should be matched by DecrementInProgress.
            base.IncrementInProgress((int)eventid);
        }

        internal void DecrementInProgress(TreeEventIds eventid)
        {
            base.DecrementInProgress((int)eventid);
        }

        internal bool CanFireEvent(TreeEventIds eventid)
        {
            // Only the enabled state decides; an event already in progress can still fire.
            return this.IsEnabled(eventid);
        }

		#endregion Misc

		#endregion // Private/Internal Properties and Methods	
          
        #region Private Members

        /// <summary>
        /// Static, so the group lists are shared across trees; the group properties fill them
        /// lazily.
        /// </summary>
        private static int[] beforeEventIndexes = null;
        private static int[] afterEventIndexes = null;
        #endregion Private Members
    }
}
