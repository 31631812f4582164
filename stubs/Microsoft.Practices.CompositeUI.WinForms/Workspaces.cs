// Stand-in for the Windows Forms part of the Composite UI Application Block: the window and deck workspaces,
// window smart-part infos and the tool-strip adapters behind UI extension sites.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.UIElements;

namespace Microsoft.Practices.CompositeUI.WinForms
{
    public class WindowSmartPartInfo : SmartPartInfo
    {
        public bool Modal { get; set; }
        public bool ControlBox { get; set; } = true;
        public bool MaximizeBox { get; set; } = true;
        public bool MinimizeBox { get; set; } = true;
        public int Width { get; set; }
        public int Height { get; set; }
        public System.Drawing.Point Location { get; set; }
    }

    /// <summary>Shows each smart part (a control) in a window of its own.</summary>
    public class WindowWorkspace : IWorkspace
    {
        private readonly Dictionary<object, Form> _windows = new Dictionary<object, Form>();
        private readonly IWin32Window _owner;
        public WindowWorkspace() { }
        public WindowWorkspace(IWin32Window owner) { _owner = owner; }

        public ReadOnlyCollection<object> SmartParts => new List<object>(_windows.Keys).AsReadOnly();
        public object ActiveSmartPart { get; private set; }
        public event EventHandler<WorkspaceEventArgs> SmartPartClosing;
        public event EventHandler<WorkspaceEventArgs> SmartPartActivated;
        public Form GetWindow(object smartPart) => _windows.TryGetValue(smartPart, out var f) ? f : null;

        public void Show(object smartPart) => Show(smartPart, new WindowSmartPartInfo());
        public void Show(object smartPart, ISmartPartInfo info)
        {
            var control = (Control)smartPart;
            if (!_windows.TryGetValue(smartPart, out var form))
            {
                form = new Form { Text = info?.Title ?? "" };
                if (info is WindowSmartPartInfo w)
                {
                    form.ControlBox = w.ControlBox; form.MaximizeBox = w.MaximizeBox; form.MinimizeBox = w.MinimizeBox;
                    if (w.Width > 0 && w.Height > 0) form.ClientSize = new System.Drawing.Size(w.Width, w.Height);
                    else form.ClientSize = control.Size;
                }
                control.Dock = DockStyle.Fill;
                form.Controls.Add(control);
                // The stub removes the form's entry only after the form has closed, so a user
                // closing the window raises no SmartPartClosing and cannot be stopped, unlike
                // CAB's WindowWorkspace, which raises that event while the form is closing and
                // lets a handler cancel it.
                form.FormClosed += (s, e) => { _windows.Remove(smartPart); form.Controls.Remove(control); };
                _windows.Add(smartPart, form);
            }
            Activate(smartPart);
            // This stub never applies WindowSmartPartInfo.Location, so the form opens where
            // Windows Forms places it; CAB's WindowWorkspace moves the window to that location.
            if (info is WindowSmartPartInfo m && m.Modal) form.ShowDialog(_owner); else form.Show(_owner);
        }
        public void Activate(object smartPart)
        {
            ActiveSmartPart = smartPart;
            SmartPartActivated?.Invoke(this, new WorkspaceEventArgs(smartPart));
        }
        public void Hide(object smartPart) => GetWindow(smartPart)?.Hide();
        public void Close(object smartPart)
        {
            var form = GetWindow(smartPart);
            if (form == null) return;
            SmartPartClosing?.Invoke(this, new WorkspaceEventArgs(smartPart));
            form.Close();
            if (ActiveSmartPart == smartPart) ActiveSmartPart = null;
        }
    }

    /// <summary>A panel that shows its smart parts stacked, the active one on top.</summary>
    public class DeckWorkspace : Panel, IWorkspace
    {
        private readonly List<object> _parts = new List<object>();
        public ReadOnlyCollection<object> SmartParts => _parts.AsReadOnly();
        public object ActiveSmartPart { get; private set; }
        public event EventHandler<WorkspaceEventArgs> SmartPartClosing;
        public event EventHandler<WorkspaceEventArgs> SmartPartActivated;

        public void Show(object smartPart) => Show(smartPart, null);
        public void Show(object smartPart, ISmartPartInfo info)
        {
            var c = (Control)smartPart;
            if (!_parts.Contains(smartPart)) { _parts.Add(smartPart); c.Dock = DockStyle.Fill; Controls.Add(c); }
            c.Show();
            Activate(smartPart);
        }
        public void Activate(object smartPart)
        {
            ((Control)smartPart).BringToFront();
            ActiveSmartPart = smartPart;
            SmartPartActivated?.Invoke(this, new WorkspaceEventArgs(smartPart));
        }
        public void Hide(object smartPart) => ((Control)smartPart).Hide();
        public void Close(object smartPart)
        {
            if (!_parts.Remove(smartPart)) return;
            SmartPartClosing?.Invoke(this, new WorkspaceEventArgs(smartPart));
            Controls.Remove((Control)smartPart);
            if (ActiveSmartPart == smartPart) ActiveSmartPart = null;
        }
    }

    /// <summary>Adds tool-strip items to a tool strip, a context menu or a drop-down item.</summary>
    public class ToolStripItemCollectionUIAdapter : IUIElementAdapter
    {
        private readonly ToolStripItemCollection _items;
        public ToolStripItemCollectionUIAdapter(ToolStripItemCollection items) { _items = items; }
        public object Add(object uiElement) { _items.Add((ToolStripItem)uiElement); return uiElement; }
        public void Remove(object uiElement) => _items.Remove((ToolStripItem)uiElement);
    }

    public class ToolStripUIAdapterFactory : IUIElementAdapterFactory
    {
        public bool Supports(object uiElement) => uiElement is ToolStrip || uiElement is ToolStripDropDownItem || uiElement is ToolStripItemCollection;
        public IUIElementAdapter GetAdapter(object uiElement)
        {
            if (uiElement is ToolStrip ts) return new ToolStripItemCollectionUIAdapter(ts.Items);
            if (uiElement is ToolStripDropDownItem dd) return new ToolStripItemCollectionUIAdapter(dd.DropDownItems);
            return new ToolStripItemCollectionUIAdapter((ToolStripItemCollection)uiElement);
        }
    }
}
