/*
 * Shows the details pane for a node: a name line, a thumbnail of the node's image, status and
 * activity lines, and a button that resets export flags. Set moves the PropertyChanged
 * subscription to the new node and rebuilds the controls. Refresh reads NodeSelection, showing a
 * count for several nodes and details for a single one. Clicking the thumbnail raises an edit
 * event for the shown node and blocks re-entry into Set while it runs.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxDesigner
{
	/// <summary>
	/// Interaction logic for Details.xaml
	/// </summary>
	public partial class Details
	{
		public Details()
		{
			InitializeComponent();
			Set(null);
		}

		public Node Node
		{
			get { return Object.DataContext as Node; }
			set { Set(value); }
		}

		public void Set(Node node)
		{
			if (_isRefreshing)
				return;

			// Non-batch nodes directly under the root are ignored, and the node shown before stays
			// displayed.
			if (node != null && node.Type!=ItemType.Batch && node.RealParent!= null && node.RealParent.Type==ItemType.Root)
				return;

            // Unsubscribing from the old node before subscribing to the new one means only the
            // shown node can trigger UpdateControls.
            var oldNode = Object.DataContext as Node;
			if (oldNode != null)
				oldNode.PropertyChanged -= OnPropertyChanged;

			if (node != null)
				node.PropertyChanged += OnPropertyChanged;

			Object.DataContext = node;
			UpdateControls(node);
		}

		private void UpdateControls(Node node)
		{
			// Property changes may arrive off the UI thread, so the update is queued back onto the
			// dispatcher asynchronously.
			if (!Dispatcher.CheckAccess())
			{
				Dispatcher.BeginInvoke(new Action(() => UpdateControls(node)));
				return;
			}

			if (node == null || node.Type == ItemType.Root)
			{
				Selection.Visibility = Visibility.Visible;
				Selection.Text = WPFLocalizeExtension.Engine.Babl.GetString("NoSelection");

				Thumbnail.Visibility = Visibility.Collapsed;
				Properties.Visibility = Visibility.Collapsed;
				return;
			}

            bool hasDetailChildren = !string.IsNullOrEmpty(node.Item.DetailChildren);
            string itemName = node.Item.Description;
            if (node.Type == ItemType.Page)
            {
                // Page names get a side suffix: Front only when IsFront is set and a FrontNode
                // exists, otherwise Rear.
                string imgSide = node.IsFront && node.FrontNode != null ?
                        WPFLocalizeExtension.Engine.Babl.GetString("Front") :
                        WPFLocalizeExtension.Engine.Babl.GetString("Rear");
                itemName = $"{itemName} - {imgSide}";
            }

            Name0.Text = itemName;
            Name1.Visibility = hasDetailChildren ? Visibility.Visible : Visibility.Collapsed;

            if (node.Type == ItemType.Batch)
            {
                ManagedProject project = ManagedProjectServiceFacade.ManagedProject;
                var batches = project?.Batches.ToArray();
                // For batches, the activity line is refreshed from the managed project's batch
                // with the same Guid, if a managed project and such a batch exist.
                ManagedBatch batch = batches?.FirstOrDefault(m => m.Id == node.Item.Guid);

                if (batch != null)
                    node.Item.ActivityStatusLine = batch.CurrentActivityLocalizedName + " - " + batch.CurrentActivityStatusDisplayName;
            }

            Node n = node;
            // Non-image nodes show a front image, falling back to a rear one; if neither yields an
            // Image, the previous thumbnail source is kept.
            if (n.Type != ItemType.Image)
            {
                n = FindImage(node, ImageSide.Front);
                if (n?.Item == null)
                    n = FindImage(node, ImageSide.Rear);
            }

            if (n?.Item is Image)
            {
                var img = (Image)n.Item;
                ctlImage.Source = img.GetThumbnail(64, -1);
                ImageRotate.Angle = n.OrientationInDegrees;
            }

            bool isVisible = false;
            // Reset is offered for a batch if it or any child is exported, for a document if it is
            // exported, and is hidden otherwise.
            if (node.Type == ItemType.Batch)
                isVisible = node.IsExported || (node.Children != null && node.Children.Any(child => child.IsExported));
            else if (node.Type == ItemType.Document)
                isVisible = node.IsExported;

            ResetExportFlag.Visibility = isVisible ? Visibility.Visible : Visibility.Hidden;

            Selection.Visibility = Visibility.Collapsed;
            Thumbnail.Visibility = Visibility.Visible;
            Properties.Visibility = Visibility.Visible;

            isVisible = node.Type == ItemType.Batch || node.Type == ItemType.Document;
            if (isVisible)
                isVisible &= !string.IsNullOrEmpty(node.Item.Status);
            Helper.SetVisibility(isVisible, txtStatus);

            isVisible = node.Type == ItemType.Batch;
            if (isVisible)
                isVisible &= !string.IsNullOrEmpty(node.Item.ActivityStatusLine);
            Helper.SetVisibility(isVisible, txtActivity);

            if (node.Item != null)
                _ctlActivityStatusLine.Text = node.Item.ActivityStatusLine;
        }

        private static Node FindImage (Node node, ImageSide side)
        {
            // Looks first for the default display image type on that side, then for any image on
            // that side.
            Node newNode = node.Find(new ImageSearch(Page.DefaultDisplayImageType, side));
            return (newNode?.Item != null) ? newNode : node.Find(new ImageSearch (side));
        }

        private void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			// Only changes to Item and Orientation redraw the pane; other properties are ignored.
			if (!string.Equals(e.PropertyName, "Item") && !string.Equals(e.PropertyName, "Orientation"))
				return;

			UpdateControls(sender as Node);
		}
		private bool _isRefreshing;

		public void Refresh()
		{
			bool allExportables = true;

			// Reset is shown only if every selected node is a batch or document; an empty
			// selection counts as all exportable.
			foreach (Node node in NodeSelection.Nodes)
				if (node.Type != ItemType.Batch && node.Type != ItemType.Document)
					allExportables = false;

			ResetExportFlag.Visibility = (allExportables) ? Visibility.Visible : Visibility.Collapsed;

			int count = NodeSelection.Nodes.Count;
			Selection.Text = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("SelectedItemCount"), count);
			Selection.Visibility = (count > 1) ? Visibility.Visible : Visibility.Collapsed;

			Helper.SetVisibility(count == 1, Thumbnail, Properties);

			if (count == 1)
				Set(NodeSelection.Nodes[0]);
		}

		private void OnClickReset(object sender, RoutedEventArgs e)
		{
			foreach (Node node in NodeSelection.Nodes)
				node.ResetExportFlag(true);
		}

		private void OnClickImage(object sender, MouseButtonEventArgs e)
		{
			Node node = Node;
			if (node == null)
				return;

			// _isRefreshing makes Set return early while the edit event is handled, so the pane
			// keeps the current node.
			_isRefreshing = true;
			Node.RaiseNodeEvent(this, new NodeEventArgs(node, NodeEvent.Edit));
			_isRefreshing = false;
		}
	}
}
