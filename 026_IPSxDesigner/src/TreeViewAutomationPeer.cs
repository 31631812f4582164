/*
 * Exposes a tree view to UI Automation as a custom control that offers the Value and Selection
 * patterns. The peer keeps the tree view it was built for and forwards value reads, value writes
 * and selection queries to it, holding no state of its own.
 */
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;

namespace IPSxDesigner
{
    public class TreeViewAutomationPeer : FrameworkElementAutomationPeer, IValueProvider, ISelectionProvider
    {
        private readonly TreeView _treeView;

        public TreeViewAutomationPeer(TreeView treeView) : base(treeView)
        {
            _treeView = treeView;
        }

        public override object GetPattern(PatternInterface patternInterface)
        {
            // Value and Selection requests return this peer itself, so clients reach the provider
            // members below; other patterns go to the base peer.
            if (patternInterface == PatternInterface.Value ||
                patternInterface == PatternInterface.Selection)
                return this;
            return base.GetPattern(patternInterface);
        }

        protected override string GetClassNameCore()
        {
            return "TreeView";
        }

        protected override AutomationControlType GetAutomationControlTypeCore()
        {
            return AutomationControlType.Custom;
        }

        /// <summary>
        /// Because this always returns false, clients may call SetValue.
        /// </summary>
        public bool IsReadOnly { get { return false; } }

        public string Value { get { return _treeView.GetValue(); } }

        public void SetValue(string value)
        {
            _treeView.SetValue(value);
        }

        /// <summary>
        /// Clients are told that several items may be selected and that a selection is required.
        /// </summary>
        public bool CanSelectMultiple { get { return true; } }

        public bool IsSelectionRequired { get { return true; } }

        public IRawElementProviderSimple[] GetSelection()
        {
            return _treeView.GetSelection();
        }
    }
}
