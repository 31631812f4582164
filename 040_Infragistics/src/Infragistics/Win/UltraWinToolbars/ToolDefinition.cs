/*
 * Describes one kind of tool that an IToolProvider offers, by Guid, display name, instance-name
 * base and a custom flag. The constructor sets every value once and the getters only read them.
 * ToString returns the display name, so any list that shows these objects as text shows that name.
 */
using System;

namespace Infragistics.Win.UltraWinToolbars
{
    internal class ToolDefinition
    {
        private System.Guid toolID;
        private bool isCustom;
        private IToolProvider toolProvider;
        /// <summary>
        /// The string.Empty initializers are replaced by the constructor, which stores whatever
        /// strings it is given, including null.
        /// </summary>
        private string customizerDisplayName = string.Empty;
        private string instanceNameBase = string.Empty;

        internal ToolDefinition(IToolProvider toolProvider, System.Guid toolID, string customizerDisplayName, string instanceNameBase, bool isCustom)
        {
            this.toolProvider = toolProvider;
            this.toolID = toolID;
            this.customizerDisplayName = customizerDisplayName;
            this.instanceNameBase = instanceNameBase;
            this.isCustom = isCustom;
        }

        /// <summary>
        /// Returns the string that is displayed in the Customize Toolbars Dialog's ToolList.
        /// </summary>
        public override string ToString()
        {
            return this.customizerDisplayName;
        }

        #region Properties

        internal string InstanceNameBase
        {
            get { return this.instanceNameBase; }
        }

        internal bool IsCustom
        {
            get { return this.isCustom; }
        }

        internal System.Guid ToolID
        {
            get { return this.toolID; }
        }

        internal IToolProvider ToolProvider
        {
            get { return this.toolProvider; }
        }

        #endregion
    }
}
