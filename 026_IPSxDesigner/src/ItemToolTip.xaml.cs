/*
 * Fills a summary view of a tree node from the Item it is given. Setting Item calls UpdateControls
 * with the item's node, or FreeControls when the item is null, so the shown fields follow the
 * setter. UpdateControls first picks an image. Then, for each group of label/value pairs, it
 * writes values only when the node type calls for them and hides the group otherwise through
 * Helper.SetVisibility. For batch nodes it first refreshes the item's activity line from the
 * managed project's batches, so the activity row reads that new text.
 */
#region

using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IPSxControls;
using IPSxCore;
using IPSxCore.Extensions;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using Image = IPSxCore.Image;

#endregion

namespace IPSxDesigner
{
    public partial class ItemToolTip
    {
        public static readonly DependencyProperty ItemProperty = DependencyProperty.Register("Item", typeof (Item), typeof (ItemToolTip));
        /// <summary>
        /// Gates the thumbnail: when false, UpdateControls hides ctlImage even if an image was
        /// found.
        /// </summary>
        public static readonly DependencyProperty ShowImageProperty = DependencyProperty.Register("ShowImage", typeof (bool), typeof (ItemToolTip));

        public Item Item
        {
            get { return (Item) GetValue(ItemProperty); }
            set
            {
                SetValue(ItemProperty, value);
                // A null item clears the icon and image rather than leaving the last node on show.
                if (value != null) UpdateControls(value.Node);
                else FreeControls();
            }
        }

        public bool ShowImage
        {
            get { return (bool) GetValue(ShowImageProperty); }
            set { SetValue(ShowImageProperty, value); }
        }

        public ItemToolTip()
        {
            InitializeComponent();
        }

        private void FreeControls()
        {
            ctlIcon.Node = null;
            ctlImage.Set(null, null);
        }

        private void UpdateControls(Node node)
        {
            if (node == null) return;

            var image = node.Item as Image;
            if (image == null)
            {
                Node childNode = node;
                while (childNode.Type != ItemType.Page && childNode.Children != null && childNode.Children.Count > 0) childNode = childNode.Children[0];
                image = childNode.Item.GetBestImage();
            }

            // An image node with a parent is shown under its parent's name and icon.
            Node nn = node.Type == ItemType.Image && node.Parent != null ? node.Parent : node;
            ctlName.Text = nn.Name;
            ctlIcon.Node = nn;

            // From here on an image node is treated as its parent, so the rows below follow the
            // parent's type, while image keeps the Image item picked earlier.
            if (node.Type == ItemType.Image && node.Parent != null) node = node.Parent;

            if (node.Type == ItemType.Batch)
            {
                var project = ManagedProjectServiceFacade.ManagedProject;
                ManagedBatch[] batches = project == null ? null : project.Batches.ToArray();
                ManagedBatch batch = batches == null ? null : batches.FirstOrDefault(m => m.Id == node.Item.Guid);
                // Stored on the item so the activity row below can read it; when no matching batch
                // is found the item keeps whatever line it already had.
                if (batch != null)
                    node.Item.ActivityStatusLine = batch.CurrentActivityLocalizedName + " - " + batch.CurrentActivityStatusDisplayName;
            }

            bool visible = node.Type == ItemType.Batch;
            // A batch with a null child list shows "0" documents.
            if (visible) ctlDocuments.Text = node.Children?.Count.ToString() ?? "0";
            Helper.SetVisibility(visible, lblDocuments, ctlDocuments);

            visible = node.Type == ItemType.Batch || node.Type == ItemType.Document;
            // Counts only pages that are neither deleted nor have a deleted side.
            if (visible) ctlPages.Text = node.GetPageCount(n => !n.IsDeleted && !n.HasDeletedSide).ToString();
            Helper.SetVisibility(visible, lblPages, ctlPages);

            visible = node.Type == ItemType.Batch || node.Type == ItemType.Document;
            if (visible)
            {
                ctlStatus.Text = node.Item.Status;
                // An empty status hides the row even for batches and documents.
                visible &= !string.IsNullOrEmpty(ctlStatus.Text);
            }
            Helper.SetVisibility(visible, lblStatus, ctlStatus);

            visible = node.Type == ItemType.Batch;
            if (visible)
            {
                ctlActivity.Text = node.Item.ActivityStatusLine;
                visible &= !string.IsNullOrEmpty(ctlActivity.Text);
            }
            Helper.SetVisibility(visible, lblActivity, ctlActivity);

            visible = node.Type == ItemType.Batch || node.Type == ItemType.Document || node.Type == ItemType.Page;
            if (visible)
            {
                ctlConfidence.Text = node.Item.Confidence.ToString();
                ctlCreated.Text = DateExtension.ToString(node.Item.Creation, false, null);
            }
            Helper.SetVisibility(visible, lblConfidence, ctlConfidence, lblCreated, ctlCreated);

            visible = node.Type == ItemType.Page;
            if (visible)
            {
                int count = node.GetImageCount();
                ctlImages.Text = count.ToString();
            }
            Helper.SetVisibility(visible, lblImages, ctlImages);

            visible = node.Type == ItemType.Page && image != null;
            if (visible)
            {
                ctlBpp.Text = image.BitsPerPixel.ToString();
                // Page items are cast to ItemWithFields to read their kind; a page item of another
                // type would throw here.
                ctlPageType.Text = ((ItemWithFields) node.Item).Kind;
                ctlFormat.Text = image.DisplayFormat;
                ctlResolution.Text = $"{image.Resolution} DPI";
                ctlDimensions.Text = $"{image.PixelSize.Width}x{image.PixelSize.Height}";
                ctlSize.Text = image.DisplaySize;
                // Shows Front only when the node is a front side and also has a FrontNode; every
                // other case reads Rear.
                ctlSide.Text = node.IsFront && node.FrontNode != null ? Babl.GetString("Front") : Babl.GetString("Rear");
            }
            Helper.SetVisibility(visible, lblBpp, ctlBpp, lblSize, ctlSize, lblSide, ctlSide, lblFormat, ctlFormat,
                                 lblResolution, ctlResolution, lblDimensions, ctlDimensions, lblPageType, ctlPageType);

            visible = ShowImage && image != null;
            Helper.SetVisibility(visible, ctlImage);
            // The thumbnail is set only when shown; when hidden, ctlImage keeps its earlier
            // content until FreeControls clears it.
            if (visible) ctlImage.Set(image.Node, image.GetThumbnail(128, -1));
        }

        private static ManagedBatch GetManagedBatch(Node node)
        {
            // Only batch nodes can map to a managed batch, matched by the item's Guid against each
            // batch Id; the result is null when there is no project or no match.
            if (node == null || node.Type != ItemType.Batch) return null;

            var project = ManagedProjectServiceFacade.ManagedProject;
            ManagedBatch[] batches = project == null ? null : project.Batches.ToArray();
            return batches == null ? null : batches.FirstOrDefault(m => m.Id == node.Item.Guid);
        }
    }
}
