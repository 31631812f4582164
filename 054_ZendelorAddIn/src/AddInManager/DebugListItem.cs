/*
 * A Windows Forms list row that shows a caption and carries, unchanged, the row id, debug URI,
 * role, process id and debug mode it was built with.
 */
using System.Windows.Forms;

namespace Zendelor.AddIn.AddInManager
{
    class DebugListItem : ListViewItem
    {
        int m_RowId;
        string m_DebugURI;
        string m_Role;
        int m_ProcessId;
        DebugMode m_DebugMode;

        /// <summary>
        /// Stores every argument as given, with no checks; only getters expose the values
        /// afterwards.
        /// </summary>
        internal DebugListItem(string DisplayText, int RowId, string DebugURI, string Role , int ProcessId, DebugMode DebugMode)
        {
            // Text is the inherited ListViewItem caption shown in the list.
            Text = DisplayText;
            m_RowId = RowId;
            m_DebugURI = DebugURI;
            m_Role = Role;
            m_ProcessId = ProcessId;
            m_DebugMode = DebugMode;
        }

        public int RowId
        {
            get { return m_RowId; }
        }

        public string DebugURI
        {
            get { return m_DebugURI; }
        }

        public string Role
        {
            get { return m_Role; }
        }

        public int ProcessId
        {
            get { return m_ProcessId; }
        }

        public DebugMode DebugMode
        {
            get { return m_DebugMode; }
        }
    }
}
