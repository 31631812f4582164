/*
 * Shows, as a tree, the operation settings that apply to the current image, and keeps the image
 * viewer's zones and preview in step with the selected tree item. Setting CurrentImage or calling
 * SetImage rebuilds the list of Settings whose Guid appears in the image's Operations, drawing on
 * both project-level and page-level operations, and UpdateTree then binds that list and restores
 * the last selection. Selection changes arrive from tree_SelectedItemChanged or from visibility
 * changes and go to SelectItem. SelectItem hands Settings to selectSettings and moves the viewer
 * to a selected Zone. RefreshSettings reloads the image file, runs the ImageProcessing plugins on
 * a temporary stream to build a preview, and carries temporary zones over to the newly selected
 * settings. lastSelectedItem, currentSettings and the subscribed zone collection are state shared
 * across these paths.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Diagnostics;

using IDRSNET;
using IPSxCore;
using IPSxPlugin;
using IPSxServiceApi;
using IPSxControls;

using Image = IPSxCore.Image;


namespace IPSxDesigner
{
    /// <summary>
    /// Logique d'interaction pour OperationsTreeControl.xaml
    /// </summary>
    public partial class OperationsTreeControl : UserControl
    {
        private Project lastProject = null;
        /// <summary>
        /// Cached delegate, so the same handler instance can be removed before it is added again to
        /// an OperationStackControl; this keeps ImageChanged from being subscribed twice.
        /// </summary>
        private EventHandler imageChanged = null;
        /// <summary>
        /// Item that last went through SelectItem. It restores the selection after the tree is
        /// rebound or shown again, and it is cleared when the viewer's image changes.
        /// </summary>
        private IHierarchicalData lastSelectedItem = null;
        /// <summary>
        /// The viewer's current zone, recorded at the end of each non-null selection event. When
        /// the tree selection is later cleared, it is compared with the viewer's zone.
        /// </summary>
        private Zone lastZone = null;
        /// <summary>
        /// Backing field for CurrentImage. RefreshSettings may replace it with the preview image
        /// without going through SetImage.
        /// </summary>
        private IPSxCore.Image currentImage = null;
        /// <summary>
        /// True from UpdateTree until SelectItem first completes. While it is true, a null tree
        /// selection is not treated as the selection being cleared.
        /// </summary>
        private bool firstSelection = true;
        private Image img = null;
        /// <summary>
        /// Settings last refreshed, which lets RefreshSettings skip repeated work. SetImage resets
        /// it to null so the next refresh always runs.
        /// </summary>
        private Settings currentSettings = null;
        /// <summary>
        /// Zone collection whose CollectionChanged is currently subscribed, kept so the handler can
        /// be detached before switching to another collection.
        /// </summary>
        private ZoneCollection zones = null;
        /// <summary>
        /// Temporary stream holding the loaded IDRS image. Its image is disposed at the start of
        /// the next RefreshProcessing.
        /// </summary>
        private StreamContext stream = null;
        private IPluginContext context = null;
        /// <summary>
        /// Settings bound to the tree. SetImage replaces this instance only when the new content
        /// differs.
        /// </summary>
        private ObservableCollection<Settings> list = new ObservableCollection<Settings>();

        /// <summary>
        /// Binds two-way by default. OnImageViewerChanged moves the ImageChanged subscription from
        /// the old viewer to the new one.
        /// </summary>
        public static readonly DependencyProperty ImageViewerProperty = DependencyProperty.Register(
            "ImageViewer",
            typeof(ImageViewer),
            typeof(OperationsTreeControl),
            new FrameworkPropertyMetadata(
                null,
                FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    new PropertyChangedCallback(OnImageViewerChanged)
                )
            );


        public OperationsTreeControl()
        {
            OriginalImage = null;
            Visible       = true;
            IsInDesignMode = false;
            InitializeComponent();
            // The handler can only be attached after InitializeComponent has created tree.
            tree.SelectedItemChanged += tree_SelectedItemChanged;
            this.IsVisibleChanged    += new DependencyPropertyChangedEventHandler(OperationsTreeControl_IsVisibleChanged);

            this.PropagateMouseWheel();

            this.Loaded += OperationsTreeControl_Loaded;
        }

        private void OperationsTreeControl_Loaded(object sender, RoutedEventArgs e)
        {
        }

        public System.Windows.Controls.TreeView Tree { get { return tree; } }

        public bool IsScanning { get; set; }
        public bool IsInDesignMode { get; set; }
        public bool Visible { get; set; }

        public object SelectedItem
        {
            get { return tree.SelectedItem; }
        }

        /// <summary>
        /// In design mode with a visible viewer, visibility changes are ignored. Hiding collapses
        /// the zone properties panel. Showing reselects the tree's item with a forced refresh, or
        /// otherwise restores lastSelectedItem.
        /// </summary>
        void OperationsTreeControl_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (IsInDesignMode && ImageViewer.IsVisible)
                return;

            // NewValue is a boxed bool; any other value gives null and the handler returns.
            bool? visible = e.NewValue as bool?;

            if (!visible.HasValue)
                return;

            if (!visible.Value) ZoneProperties.Visibility = Visibility.Collapsed;
            else if (tree.SelectedItem != null) SelectItem(tree.SelectedItem as IHierarchicalData, true);
            else if (lastSelectedItem != null) SelectItem(lastSelectedItem);
        }

        /// <summary>
        /// Refreshes the preview and zones unless a scan is running, and asks PageReader to update
        /// the zones asynchronously on this dispatcher. The settings' "Direct" user interface is
        /// shown in Properties only when the tree's selected item is itself a Settings; when a zone
        /// is selected, Properties stays as it was.
        /// </summary>
        private void selectSettings(Settings settings, bool forceUpdate = false)
        {
            if (settings == null)
                return;

            if (!IsScanning)
                RefreshSettings(settings, forceUpdate);

            ZoneCollection zones = settings.Zones;
            if (zones != null)
                PageReader.Instance.UpdateAsync(zones, this.Dispatcher);

            if (tree.SelectedItem is Settings)
            {
                FrameworkElement control = settings.GetUserInterface("Direct");


                // The panel is collapsed when the settings offer no interface or no image is
                // loaded.
                if ((control != null) && (CurrentImage != null))
                {
                    if (control is OperationStackControl)
                        (control as OperationStackControl).Settings = (settings as OperationStackSettings);

                    Properties.Content = control;
                    Properties.Visibility = Visibility.Visible;

                    OperationStackControl osControl = control as OperationStackControl;
                    if (osControl != null)
                    {
                        if (imageChanged == null)
                        {
                            imageChanged = DesignerView_ImageChanged;
                        }

                        // Removing before adding keeps a single subscription even when the same
                        // control is returned on later selections.
                        osControl.ImageChanged -= imageChanged;
                        osControl.ImageChanged += imageChanged;
                        osControl.IsVisibleChanged += new DependencyPropertyChangedEventHandler(control_IsVisibleChanged);
                    }
                }
                else
                {
                    Properties.Visibility = Visibility.Collapsed;
                }
            }
        }

        void control_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
        }

        /// <summary>
        /// When the operation stack changes the image, the first settings in the list is refreshed
        /// with force, so the preview is rebuilt even though the settings object is unchanged.
        /// </summary>
        void DesignerView_ImageChanged(object sender, EventArgs e)
        {
            if (list.Any())
                RefreshSettings(list.First(), true);
        }

        public void ResetLastSelectedItem()
        {
            lastSelectedItem = null;
        }

        public void UnselectAll()
        {
            if (tree.SelectedItem != null)
                (tree.SelectedItem as IHierarchicalData).IsSelected = false;
        }

        /// <summary>
        /// If the previously selected item belongs to settings that are not among the current
        /// image's operations, the request is dropped and nothing changes. Otherwise, Settings go
        /// to selectSettings, Zones update the viewer and the zone properties, and any other item
        /// clears the viewer's zones.
        /// </summary>
        public void SelectItem(IHierarchicalData item, bool forceUpdate = false)
        {
            Settings parent = null;
            if (lastSelectedItem != null)
            {
                parent = lastSelectedItem.FindAncestorOfType<Settings>();
                if ((CurrentImage != null) &&
                    (parent != null) &&
                    (CurrentImage.Operations != null) &&
                    (!CurrentImage.Operations.Contains(parent.Guid)))
                    item = null;
            }

            if (item == null)
                return;
            else if (item is Settings)
                selectSettings(item as Settings, forceUpdate);
            else if (item is Zone)
            {
                Zone zone = item as Zone;

                // A temporary zone only marks its owning settings and itself as selected, then
                // returns early without becoming lastSelectedItem.
                if (zone.IsTemporary)
                {
                    Settings settings = zone.FindAncestorOfType<Settings>();
                    if (settings != null)
                    {
                        if (!settings.IsSelected)
                            settings.IsSelected = true;
                    }
                    zone.IsSelected = true;
                    return;
                }

                Settings previousSetting = null;
                if (lastSelectedItem != null)
                    previousSetting = lastSelectedItem.FindAncestorOfType<Settings>();
                else
                    previousSetting = null;
                Settings newSetting = zone.FindAncestorOfType<Settings>();
                // Settings are refreshed when the same zone is selected again or when the zone
                // belongs to different settings than the previous item. Example: with zone Z1 of
                // settings S selected, picking Z2 of the same S skips the refresh, while picking
                // Z1 again refreshes S.
                if ((item == lastSelectedItem) || ((newSetting != null) && (newSetting != previousSetting)))
                    selectSettings(newSetting, forceUpdate);

                ImageViewer.Instance.CurrentZone = zone;
                ZoneProperties.Zone = zone;
            }
            else
                ImageViewer.Instance.Zones = null;

            if (firstSelection)
                firstSelection = false;

            item.IsSelected = true;
            lastSelectedItem = item;
        }

        /// <summary>
        /// A null new value after the first selection means the selection was cleared; the viewer's
        /// current zone is reselected only if it differs from lastZone. Otherwise, outside design
        /// mode, the tree's item is selected, falling back to lastSelectedItem when an image with
        /// operations is loaded, and lastZone is recorded.
        /// </summary>
        void tree_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            if (!firstSelection && e.NewValue == null)
            {
                Zone zone = ImageViewer.Instance.CurrentZone;
                if (lastZone != zone)
                    SelectItem(zone);
            }
            else
            {
                if (!IsInDesignMode)
                {
                    if (tree.SelectedItem != null && tree.SelectedItem is IHierarchicalData)
                        SelectItem(tree.SelectedItem as IHierarchicalData);
                    else if (lastSelectedItem != null && (CurrentImage != null) && (CurrentImage.Operations != null))
                        SelectItem(lastSelectedItem);
                    else
                        SelectItem(null);
                }
                lastZone = ImageViewer.Instance.CurrentZone;
            }
        }

        public Image OriginalImage { get; set; }

        public Image CurrentImage
        {
            get
            {
                return currentImage;
            }
            set
            {
                // No force here, so assigning the image already shown does nothing.
                SetImage(value);
            }
        }

        /// <summary>
        /// Runs on the UI thread. It binds list and, only when nothing is selected, reselects
        /// lastSelectedItem with a forced refresh.
        /// </summary>
        private void UpdateTree()
        {
            if (!this.Dispatcher.CheckAccess())
            {
                this.Dispatcher.Invoke(new Action(() => UpdateTree()));
                return;
            }

            // Reset so that null selection events raised while the source is rebound go to the
            // non-clearing branch of tree_SelectedItemChanged.
            firstSelection = true;

            tree.ItemsSource = list;

            if (list != null)
            {
                foreach (Settings element in list)
                {
                    if ((element.Zones != null) && element.Zones.Contains(lastZone))
                    {
                        if (tree.SelectedItem == null)
                            SelectItem(lastSelectedItem, true);
                        return;
                    }
                }
            }

            if (tree.SelectedItem == null)
                SelectItem(lastSelectedItem, true);
        }

        public void ForceUpdate()
        {
            // Clearing ItemsSource first makes the tree rebuild even when list is the same
            // instance as before.
            tree.ItemsSource = null;

            UpdateTree();
        }

        /// <summary>
        /// Walks the image's operation Guids in order, adding each matching project operation once
        /// and each matching page operation. Example: Operations [A, B], with A in the project and
        /// B on a page, gives the list [A, B].
        /// </summary>
        public void SetImage(Image value, bool forceUpdate = false)
        {
            if (!forceUpdate && (value == currentImage))
                return;

            currentImage = value;

            ObservableCollection<Settings> newList = new ObservableCollection<Settings>();
            currentSettings = null;

            Project current = Project.Current;

            if ((current != null) && (value != null) && (value.Operations != null))
            {
                // Adds settings from the project
                foreach (var guid in value.Operations)
                {
                    foreach (Settings settings in current.Operations)
                    {
                        if (settings.Guid.Equals(guid) &&
                            (!newList.Contains(settings)))
                        {
                            newList.Add(settings);
                        }
                    }

                    foreach (PageDefinition page in current.Pages)
                        addPageSettingsInList(ref newList, guid, page);
                }
            }

            // The displayed list is replaced only when the old or new list is empty, the counts
            // differ, or some new settings is missing from the old list. Example: old [A, B] and
            // new [B, A] keep the old instance; UpdateTree runs either way.
            if (list == null)
                list = newList;
            else if ((list != null)
                && ((list.Count == 0)
                || (newList.Count == 0)))
                list = newList;
            else if ((list.Count == newList.Count))
            {
                foreach (Settings settings in newList)
                    if (!list.Contains(settings))
                    {
                        list = newList;
                        break;
                    }
            }
            else
                list = newList;

            UpdateTree();
        }

        /// <summary>
        /// Appends every page operation with the given Guid; unlike project operations, no
        /// duplicate check is made.
        /// </summary>
        private void addPageSettingsInList(ref ObservableCollection<Settings> list, Guid guid, PageDefinition page)
        {
            if ((page.Operations != null) &&
                (page.Operations.Count > 0))
            {
                foreach (Settings settings in page.Operations)
                {
                    if (settings.Guid.Equals(guid))
                        list.Add(settings);
                }
            }
        }

        /// <summary>
        /// Runs on the UI thread and does nothing in design mode. A null settings or image clears
        /// the viewer's zones. Without force, it returns early when the viewer already shows these
        /// settings' zones and the settings match the last refresh.
        /// </summary>
        public void RefreshSettings(Settings settings, bool forceUpdate = false)
        {
            if (!this.Dispatcher.CheckAccess())
            {
                this.Dispatcher.Invoke(new Action(() => RefreshSettings(settings, forceUpdate)));
                return;
            }

            if (IsInDesignMode)
                return;

            if ((settings == null) || (CurrentImage == null))
            {
                ImageViewer.Instance.Zones = null;
                return;
            }

            if (!forceUpdate
            && (ImageViewer.Zones == settings.Zones)
            && (settings == currentSettings))
                return;

            currentSettings = settings;

            if (zones != null)
                zones.CollectionChanged -= zones_CollectionChanged;
            zones = settings.Zones;

            // Everything below needs OriginalImage. Without it, only currentSettings and zones are
            // updated, and the collection is not subscribed.
            Image image = OriginalImage;

            if (image != null)
            {
                StreamContext context = RefreshProcessing(settings, image);

                zones = TryGetZones(settings);
                if (zones != null)
                {
                    // zones is the settings' own collection. Its ImageInfo is set here from the
                    // original image's pixel size, depth and resolution, and set again from
                    // image.Info further down.
                    zones.ImageInfo = new ImageInfo(
                        image.PixelSize.Width,
                        image.PixelSize.Height,
                        image.BitsPerPixel,
                        image.Resolution);
                }

                // The preview is built only when preview is enabled and processing returned a
                // stream. The image's operations are copied onto it, the viewer is given its node,
                // and any running scanning context is stopped.
                if (UserSettings.Current.EnablePreviewInNavigator && (context != null))
                {
                    img = new Image(image.Node.ImageType, image.Node.Side);
                    // The preview image takes over the processed IDRS image. If RefreshProcessing
                    // returned null because loading failed or the settings have no parent, the
                    // preview is skipped.
                    img.Adopt((context.IdrsImage as CImage), true);
                    foreach (var operation in image.Operations)
                        img.AddOperation(operation);

                    ImageViewer.Instance.Set(img.Node, null, false, true);
                    Node.CurrentScanningContext?.Stop();
                }

                Zone currentZone = ImageViewer.Instance.CurrentZone;
                ZoneCollection currentZones = ImageViewer.Instance.Zones;
                ZoneCollection newZones = settings.Zones;
                if (newZones == null)
                    newZones = new ZoneCollection();

                // Temporary zones drawn on the previous collection move to the new settings'
                // zones, get a regenerated name, and are removed from the old collection.
                if ((currentZones != null) && (currentZones != newZones))
                {
                    // Moves temporary zones if needed
                    IEnumerable<Zone> temporaryZones =
                        currentZones.Where<Zone>(z => z.IsTemporary);

                    newZones.AddRange(temporaryZones);

                    foreach (Zone zone in temporaryZones)
                        zone.GenerateName(null);

                    currentZones.RemoveRange(temporaryZones);
                }

                if (ImageViewer.Instance != null)
                    ImageViewer.Instance.Zones = newZones;

                // The viewer's current zone is kept only if it belongs to the new collection.
                if (newZones.Contains(currentZone))
                    ImageViewer.Instance.CurrentZone = currentZone;

                if (zones != null)
                {
                    zones.ImageInfo = image.Info;

                    zones.CollectionChanged -= zones_CollectionChanged;
                    zones.CollectionChanged += zones_CollectionChanged;
                }

                // CurrentImage now points at the preview, set directly so that the tree's list is
                // not rebuilt.
                if (UserSettings.Current.EnablePreviewInNavigator && (context != null))
                    currentImage = img;
            }
        }

        /// <summary>
        /// When a zone collection becomes empty, the shared properties host is cleared and
        /// collapsed.
        /// </summary>
        void zones_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (UIElementPropertiesExtension.Host == null)
                return;

            ZoneCollection zones = sender as ZoneCollection;

            if ((zones != null) && (zones.Count <= 0))
            {
                UIElementPropertiesExtension.Host.Content = null;
                UIElementPropertiesExtension.Host.Visibility = Visibility.Collapsed;
            }
        }

        private ZoneCollection TryGetZones(IHierarchicalData item)
        {
            var settings = item as Settings;

            return (settings != null ? settings.Zones : null);
        }

        /// <summary>
        /// Disposes the previous stream's image first. Then, only with preview enabled, it loads
        /// the file into a new IDRS image on a fresh temporary stream and runs the settings'
        /// operations against it. Returns null when preview is off, loading throws (the exception
        /// goes to the console), or the settings have no parent.
        /// </summary>
        private StreamContext RefreshProcessing(Settings settings, Image image)
        {
            if ((stream != null) &&
                (stream.HasIdrsImage))
                stream.IdrsImage.Dispose();

            if (!UserSettings.Current.EnablePreviewInNavigator)
                return null;

            stream = GlobalContext.NewTemporaryStreamContext();

            stream.IsImporting = false;
            
            try
            {
                CImage idrsImage = new CImage(Idrs.Instance);

                if (!File.Exists(image.PathOnDisk))
                    Debugger.Break();

                idrsImage.Load(image.PathOnDisk);

                stream.IdrsImage = idrsImage;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                return null;
            }

            if (settings.Parent == null)
                return null;

            // Each operation returned is processed against the same stream, one after another.
            IEnumerable<Settings> settingsList = settings.GetAllOperations();
            if ((settingsList != null) && (settingsList.Count() > 0))
            {
                foreach (Settings setting in settingsList)
                    ProcessPlugin(stream, setting);
            }

            return stream;
        }

        /// <summary>
        /// Only factories in the ImageProcessing category run. StoreImage is turned off for the run
        /// and restored afterwards. The plugin goes through Begin, Run, End and Free in that order,
        /// with the shared stream attached to its context.
        /// </summary>
        private void ProcessPlugin(StreamContext stream, Settings settings)
        {
            if (!settings.Factory.Category.Equals("ImageProcessing"))
                return;

            Plugin plugin = settings.Factory.CreateInstance();

            OperationStackSettings stackSettings = settings as OperationStackSettings;
            bool storeImage = stackSettings.StoreImage;
            stackSettings.StoreImage = false;
            
            context = plugin.Begin(settings);
            context.Stream = stream;
            plugin.Run(context);
            plugin.End(context);
            plugin.Free(context);

            stackSettings.StoreImage = storeImage;
        }

        public ImageViewer ImageViewer
        {
            get
            {
                return (ImageViewer)this.GetValue(ImageViewerProperty);
            }
            set
            {
                this.SetValue(ImageViewerProperty, value);
            }
        }

        /// <summary>
        /// A new image in the viewer clears lastSelectedItem, so the old selection is not restored
        /// against it.
        /// </summary>
        private void ImageViewer_ImageChanged(object sender)
        {
            lastSelectedItem = null;
        }

        private static void OnImageViewerChanged(
            DependencyObject obj,
            DependencyPropertyChangedEventArgs args
            )
        {
            OperationsTreeControl view = obj as OperationsTreeControl;

            // Remove handler for oldValue.ImageChanged
            var oldValue = args.OldValue as ImageViewer;
            if (oldValue != null)
                oldValue.ImageChanged -= view.ImageViewer_ImageChanged;

            // Add handler for newValue.ImageChanged (if not null)
            if (args.NewValue is ImageViewer)
                (args.NewValue as ImageViewer).ImageChanged += view.ImageViewer_ImageChanged;
        }

        private static bool CanDropSimpleCallback(SimpleDropInfo info)
        {
            return false;
        }

        /// <summary>
        /// Both drop callbacks return false, so every drop is rejected wherever these delegates are
        /// used.
        /// </summary>
        public static Func<SimpleDropInfo, bool> CanDropSimpleCallbackFunc
        {
            get { return CanDropSimpleCallback; }
        }

        private static bool CanDropCallback(DropInfo info)
        {
            return false;
        }

        public static Func<DropInfo, bool> CanDropCallbackFunc
        {
            get { return CanDropCallback; }
        }
    }
}
