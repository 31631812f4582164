/*
 * Shows the icon for a Node: setting the Node dependency property runs Update, which picks a page
 * image or a folder image from the node's type and state. The six images are looked up from
 * resources once and kept in static fields shared by every instance, and Update moves onto the
 * dispatcher thread before it touches any element.
 */
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using IPSxCore;
using IPSxControls;
using Color = System.Windows.Media.Color;
using Size = System.Windows.Size;
using Control = System.Windows.Controls.Control;


namespace IPSxDesigner {
    public partial class TreeIcon : CustomControl {
        /// <summary>
        /// The node property.
        /// </summary>
        public static readonly DependencyProperty NodeProperty = DependencyProperty.Register("Node", typeof(Node), typeof(TreeIcon),
            new PropertyMetadata(null, (d, e) => { if (e.NewValue != null) ((TreeIcon) d).Update(); }));

        private static ImageSource _batch;
        private static ImageSource _folder;
        private static ImageSource _folderClosed;
        private static ImageSource _folderOpened;
        private static ImageSource _page;
        private static ImageSource _rear;

        public TreeIcon() {
            // Each image is resolved only while its static field is still null, so later instances
            // reuse the cached value.
            if (_batch == null) _batch = (ImageSource) FindResource("FolderImage");
            if (_folder == null) _folder = (ImageSource) FindResource("FolderEmptyImage");
            if (_folderClosed == null) _folderClosed = (ImageSource) FindResource("FolderClosedImage");
            if (_folderOpened == null) _folderOpened = (ImageSource) FindResource("FolderOpenedImage");
            if (_page == null) _page = (ImageSource) FindResource("PageImage");
            if (_rear == null) _rear = (ImageSource) FindResource("RearImage");
            // This is set before InitializeComponent, so elements built from the markup inherit
            // the control itself as their data context.
            DataContext = this;
            
            InitializeComponent();
        }

        /// <summary>
        /// Gets or sets the node whose icon is displayed.
        /// </summary>
        /// <value>The node.</value>
        public Node Node {
            get { return (Node) GetValue(NodeProperty); }
            set { 
                    SetValue(NodeProperty, value); 
                    if (value != null) 
                        Update(); 
            }
        }

        private void Update() {
            // When called off the UI thread, Update runs itself again synchronously through the
            // dispatcher and then returns.
            if (!Dispatcher.CheckAccess()) { Dispatcher.Invoke(Update); return; }
            Page.Visibility = Node.Type == ItemType.PAGE ? Visibility.Visible : Visibility.Collapsed;
            Folder.Visibility = Node.Type != ItemType.PAGE ? Visibility.Visible : Visibility.Collapsed;

            switch(Node.Type) {
                case ItemType.BATCH: { FolderIcon.Source = _batch; break; }
                // A folder with null or zero children gets the empty image; otherwise IsExpanded
                // chooses the opened image over the closed one.
                case ItemType.FOLDER: { FolderIcon.Source = Node.Children == null || Node.Children.Count < 1 ? _folder : Node.IsExpanded ? _folderOpened : _folderClosed; break; }
                // A page shows the rear image only when SideIcon is on and the node is not a front
                // node with a FrontNode; with SideIcon off it always shows the page image.
                default: { PageIcon.Source = (!SystemVariables.SideIcon || (Node.IsFront && Node.FrontNode != null)) ? _page : _rear; break; }
            }
        }
    }
}
