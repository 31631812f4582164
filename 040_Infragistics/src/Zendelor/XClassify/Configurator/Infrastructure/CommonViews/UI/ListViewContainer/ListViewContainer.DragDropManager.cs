/*
 * Part of a drag-and-drop helper for ListViewContainer controls: it writes trace text to the
 * Windows debug output, passes log messages to the delegate in _mylog, logs mouse moves over a
 * container, and hands a drop on to LvcDragDrop for the container kept in _lastDragLvc.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.ListViewContainer
{
    public partial class DragDropManager
    { 
        [DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
        private static extern void OutputDebugString(String lpOutputString);

        private void safeTrace(string source, string message)
        {
            OutputDebugString("DesignerModule::DragDropManager::" + source + ": " + message + Environment.NewLine);
        }

        private Action<string> _mylog;
        private void mylog(string message)
        {
            _mylog(message);
        }

        private void _xbar_MouseMove(object sender, MouseEventArgs e)
        {
            ListViewContainer container = sender as ListViewContainer;
            if (container == null)
            return;

            mylog("_xbar_MouseMove");
        }

        object lastMouseDownLocation;

        private string _lastg;

        public void XBarDragDrop(object sender, DragEventArgs e)
        {
            // The drop target comes from _lastDragLvc, not from sender; when that field is null
            // the drop does nothing here.
            ListViewContainer lvc = _lastDragLvc;
            if (lvc != null)
            {
                mylog("explorerBar_DragDrop: ");
                LvcDragDrop(lvc, e);
            }
        }

        public EventHandler<ItemsMovedEventAgs> ItemsMoved;
    }
}
