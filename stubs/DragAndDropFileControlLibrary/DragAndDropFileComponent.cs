// Stand-in for the drag-and-drop file component library: a component that lets its hosting form accept
// dropped files and reports their names.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace DragAndDropFileControlLibrary
{
    public class FileDroppedEventArgs : EventArgs
    {
        public FileDroppedEventArgs(string[] filenames) { Filenames = filenames; }
        public string[] Filenames { get; }
    }

    public delegate void FileDroppedEventHandler(object sender, FileDroppedEventArgs e);

    public class DragAndDropFileComponent : Component, ISupportInitialize
    {
        private Form _form;
        public DragAndDropFileComponent() { }
        public DragAndDropFileComponent(IContainer container) { container?.Add(this); }

        public event FileDroppedEventHandler FileDropped;

        public Form HostingForm
        {
            get => _form;
            set
            {
                if (_form != null) { _form.DragEnter -= OnDragEnter; _form.DragDrop -= OnDragDrop; }
                _form = value;
                if (_form == null) return;
                _form.AllowDrop = true;
                _form.DragEnter += OnDragEnter;
                _form.DragDrop += OnDragDrop;
            }
        }

        private void OnDragEnter(object sender, DragEventArgs e)
            => e.Effect = e.Data.GetDataPresent(DataFormats.FileDrop) ? DragDropEffects.Copy : DragDropEffects.None;

        private void OnDragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetData(DataFormats.FileDrop) is string[] files && files.Length > 0)
                FileDropped?.Invoke(this, new FileDroppedEventArgs(files));
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
