/*
 * Maps explorer-bar event ids onto the shared EventManagerBase, casting each
 * UltraExplorerBarEventIds value to the base's integer index for enabling, disabling and
 * in-progress queries. Whole groups of events can also be switched: all events through the base's
 * AllEventsEnabled flag, or the before and after sets through two fixed index arrays. Internal
 * members let the bar check whether an event may fire and raise or lower its in-progress state.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class UltraExplorerBarEventManager : Infragistics.Shared.EventManagerBase
    {
        private UltraExplorerBar explorerBar;
        /// <summary>
        /// Both arrays are static: they are built on first use and then shared by every instance.
        /// </summary>
        private static int[] beforeEventIndexes;
        private static int[] afterEventIndexes;

        public UltraExplorerBarEventManager(UltraExplorerBar explorerBar) : base(59)
        {
            this.explorerBar = explorerBar;
        }

        internal UltraExplorerBar ExplorerBar
        {
            get
            {
                return explorerBar;
            }
        }

        private int[] AfterEventIndexes
        {
            get
            {
                if (afterEventIndexes == null)
                {
                    // The entries are event ids in integer form. An id that appears in neither
                    // array is switched only by AllEvents or by its own id.
                    afterEventIndexes = new int[] { 3, 5, 8, 11, 14, 36, 16, 18, 20, 22, 24, 29, 38, 31, 33, 35, 43, 45, 47, 49 };
                }
                return afterEventIndexes;
            }
        }

        private int[] BeforeEventIndexes
        {
            get
            {
                if (beforeEventIndexes == null)
                {
                    beforeEventIndexes = new int[] { 2, 4, 6, 7, 10, 12, 15, 37, 17, 19, 21, 23, 27, 30, 39, 32, 40, 41, 42, 34, 44, 46, 48 };
                }
                return beforeEventIndexes;
            }
        }

        public bool InProgress(UltraExplorerBarEventIds eventid)
        {
            return base.InProgress((int)eventid);
        }

        public bool IsEnabled(UltraExplorerBarEventIds eventid)
        {
            return base.IsEnabled((int)eventid);
        }

        public void SetEnabled(UltraExplorerBarEventIds eventid, bool enabled)
        {
            base.SetEnabled((int)eventid, enabled);
        }

        /// <summary>
        /// AllEvents reads the base's single flag, while the before and after groups query the base
        /// with their index arrays. An unrecognized group reports false.
        /// </summary>
        public bool IsEnabled(UltraExplorerBarEventGroups group)
        {
            switch (group)
            {
                case UltraExplorerBarEventGroups.AllEvents:
                    return AllEventsEnabled;
                case UltraExplorerBarEventGroups.BeforeEvents:
                    return IsEnabled(BeforeEventIndexes);
                case UltraExplorerBarEventGroups.AfterEvents:
                    return IsEnabled(AfterEventIndexes);
                default:
                    return false;
            }
        }

        /// <summary>
        /// An unrecognized group value changes nothing.
        /// </summary>
        public void SetEnabled(UltraExplorerBarEventGroups group, bool enabled)
        {
            switch (group)
            {
                case UltraExplorerBarEventGroups.AllEvents:
                    AllEventsEnabled = enabled;
                    return;
                case UltraExplorerBarEventGroups.BeforeEvents:
                    SetEnabled(BeforeEventIndexes, enabled);
                    return;
                case UltraExplorerBarEventGroups.AfterEvents:
                    SetEnabled(AfterEventIndexes, enabled);
                    return;
                default:
                    return;
            }
        }

        /// <summary>
        /// Checks only the id's enabled state and does not look at whether the event is already in
        /// progress.
        /// </summary>
        internal bool CanFireEvent(UltraExplorerBarEventIds eventid)
        {
            return IsEnabled(eventid);
        }

        internal void DecrementInProgress(UltraExplorerBarEventIds eventid)
        {
            base.DecrementInProgress((int)eventid);
        }

        internal void IncrementInProgress(UltraExplorerBarEventIds eventid)
        {
            base.IncrementInProgress((int)eventid);
        }
    }
}
