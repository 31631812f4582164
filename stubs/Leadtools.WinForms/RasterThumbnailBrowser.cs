// Stand-in for the imaging SDK's image list and thumbnail browser (Leadtools.WinForms): items laid out in a
// scrolling row or column, drawn by the list or by its owner, single selection with the mouse, hit testing,
// and a browser that loads the thumbnails of a folder's files after the call returns, item by item.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Leadtools.Codecs;

namespace Leadtools.WinForms
{
    public enum RasterImageListScrollStyle { Horizontal, Vertical }
    public enum RasterImageListSelectionMode { None, Single, Multi }
    public enum RasterImageListViewStyle { Explorer, OwnerDraw }
    [Flags] public enum RasterThumbnailBrowserLoadFlags { None = 0 }

    public class RasterImageListItem
    {
        private bool _selected;
        public RasterImageListItem() { }
        public RasterImageListItem(RasterImage image, int page, string text) { Image = image; Page = page; Text = text; }
        public RasterImageList ImageList { get; internal set; }
        public RasterImage Image { get; set; }
        /// <summary>The page of the image this item shows, from 1.</summary>
        public int Page { get; set; } = 1;
        public string Text { get; set; }
        public string FileName { get; set; }
        public object Tag { get; set; }
        public bool Selected
        {
            get => _selected;
            set { if (_selected == value) return; _selected = value; ImageList?.Invalidate(); }
        }
    }

    public class RasterImageListItemCollection : IEnumerable<RasterImageListItem>
    {
        private readonly RasterImageList _owner;
        private readonly List<RasterImageListItem> _list = new List<RasterImageListItem>();
        internal RasterImageListItemCollection(RasterImageList owner) { _owner = owner; }
        public int Count => _list.Count;
        public RasterImageListItem this[int index] => _list[index];
        public void Add(RasterImageListItem item) { item.ImageList = _owner; _list.Add(item); _owner.UpdateScroll(); }
        public void Clear()
        {
            if (_owner.AutoDisposeImages) foreach (var i in _list) i.Image?.Dispose();
            _list.Clear(); _owner.UpdateScroll();
        }
        public int IndexOf(RasterImageListItem item) => _list.IndexOf(item);
        public IEnumerator<RasterImageListItem> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class RasterImageListDrawItemEventArgs : EventArgs
    {
        public RasterImageListDrawItemEventArgs(Graphics graphics, RasterImageListItem item) { Graphics = graphics; Item = item; }
        public Graphics Graphics { get; }
        public RasterImageListItem Item { get; }
    }

    public class RasterImageList : ScrollableControl
    {
        public RasterImageList()
        {
            Items = new RasterImageListItemCollection(this);
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            AutoScroll = true;
            BackColor = SystemColors.Window;
        }

        public RasterImageListItemCollection Items { get; }
        public IList<RasterImageListItem> SelectedItems { get { var r = new List<RasterImageListItem>(); foreach (var i in Items) if (i.Selected) r.Add(i); return r; } }
        public bool ShowItemText { get; set; } = true;
        public Size ItemSize { get; set; } = new Size(132, 172);
        public Size ItemImageSize { get; set; } = new Size(96, 136);
        public Size ItemSpacingSize { get; set; } = new Size(5, 5);
        public RasterImageListScrollStyle ScrollStyle { get; set; } = RasterImageListScrollStyle.Vertical;
        public RasterImageListSelectionMode SelectionMode { get; set; } = RasterImageListSelectionMode.Single;
        public RasterImageListViewStyle ViewStyle { get; set; }
        public RasterPaintProperties PaintProperties { get; set; } = new RasterPaintProperties();
        public Color ItemBackColor { get; set; } = SystemColors.Control;
        public Color ItemForeColor { get; set; } = SystemColors.ControlText;
        public Color ItemSelectedBackColor { get; set; } = SystemColors.Highlight;
        public Color ItemSelectedForeColor { get; set; } = SystemColors.HighlightText;
        public BorderStyle BorderStyle { get; set; }
        public BorderStyle ItemBorderStyle { get; set; }
        public BorderStyle ItemImageBorderStyle { get; set; }
        /// <summary>
        /// DoubleBuffer, keyboard and rubber-band settings, sorting, TopIndex and SelectUserImage
        /// are only stored; the control is always double-buffered, and setting TopIndex does not
        /// scroll.
        /// </summary>
        public bool DoubleBuffer { get; set; }
        public bool EnableKeyboard { get; set; }
        public bool EnableRubberBandSelection { get; set; }
        public bool AutoDeselectItems { get; set; } = true;
        public bool AutoDisposeImages { get; set; } = true;
        public SortOrder Sorting { get; set; }
        public int TopIndex { get; set; }
        public RasterImage SelectUserImage { get; set; }

        public event EventHandler<RasterImageListDrawItemEventArgs> DrawItem;
        public event PaintEventHandler PaintBackground;
        public event EventHandler SelectedIndexChanged;

        public static Rectangle GetFixedAspectRatioImageRectangle(int imageWidth, int imageHeight, Rectangle destRect)
        {
            if (imageWidth <= 0 || imageHeight <= 0) return Rectangle.Empty;
            double s = Math.Min(destRect.Width / (double)imageWidth, destRect.Height / (double)imageHeight);
            int w = (int)(imageWidth * s), h = (int)(imageHeight * s);
            return new Rectangle(destRect.X + (destRect.Width - w) / 2, destRect.Y + (destRect.Height - h) / 2, w, h);
        }

        /// <summary>The item's cell in client coordinates (scrolled).</summary>
        public Rectangle GetItemRectangle(RasterImageListItem item)
        {
            int i = Items.IndexOf(item);
            if (i < 0) return Rectangle.Empty;
            // Items stand in a single column, or a single row when scrolling horizontally, and
            // never wrap, unlike the real list, which fills each row across its width before
            // starting the next.
            int step = ScrollStyle == RasterImageListScrollStyle.Vertical ? ItemSize.Height + ItemSpacingSize.Height : ItemSize.Width + ItemSpacingSize.Width;
            var p = ScrollStyle == RasterImageListScrollStyle.Vertical ? new Point(ItemSpacingSize.Width, ItemSpacingSize.Height + i * step) : new Point(ItemSpacingSize.Width + i * step, ItemSpacingSize.Height);
            p.Offset(AutoScrollPosition);
            return new Rectangle(p, ItemSize);
        }

        public RasterImageListItem HitTest(int x, int y)
        {
            foreach (var i in Items) if (GetItemRectangle(i).Contains(x, y)) return i;
            return null;
        }

        public void EnsureVisible(int index)
        {
            if (index < 0 || index >= Items.Count) return;
            var r = GetItemRectangle(Items[index]);
            if (!ClientRectangle.Contains(r)) AutoScrollPosition = new Point(r.X - AutoScrollPosition.X - ItemSpacingSize.Width, r.Y - AutoScrollPosition.Y - ItemSpacingSize.Height);
        }

        internal void UpdateScroll()
        {
            int n = Items.Count;
            AutoScrollMinSize = ScrollStyle == RasterImageListScrollStyle.Vertical
                ? new Size(0, n * (ItemSize.Height + ItemSpacingSize.Height) + ItemSpacingSize.Height)
                : new Size(n * (ItemSize.Width + ItemSpacingSize.Width) + ItemSpacingSize.Width, 0);
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var hit = HitTest(e.X, e.Y);
            // Multi behaves as Single in this stub: a click selects just the hit item and clears
            // all others, with no Ctrl or Shift extension as the real list offers.
            if (SelectionMode == RasterImageListSelectionMode.None || (hit == null && !AutoDeselectItems)) return;
            foreach (var i in Items) i.Selected = i == hit;
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (PaintBackground != null) PaintBackground(this, e); else e.Graphics.Clear(BackColor);
            foreach (var item in Items)
            {
                var r = GetItemRectangle(item);
                if (!r.IntersectsWith(e.ClipRectangle)) continue;
                if (ViewStyle == RasterImageListViewStyle.OwnerDraw && DrawItem != null) { DrawItem(this, new RasterImageListDrawItemEventArgs(e.Graphics, item)); continue; }
                using (var b = new SolidBrush(item.Selected ? ItemSelectedBackColor : ItemBackColor)) e.Graphics.FillRectangle(b, r);
                // The item's Page is not used; the image paints whichever of its pages is current.
                if (item.Image != null)
                    item.Image.Paint(e.Graphics, GetFixedAspectRatioImageRectangle(item.Image.ImageWidth, item.Image.ImageHeight, new Rectangle(r.X + (r.Width - ItemImageSize.Width) / 2, r.Y + 4, ItemImageSize.Width, ItemImageSize.Height)), PaintProperties);
                if (ShowItemText)
                    TextRenderer.DrawText(e.Graphics, item.Text, Font, new Rectangle(r.X, r.Bottom - Font.Height - 4, r.Width, Font.Height + 4), item.Selected ? ItemSelectedForeColor : ItemForeColor);
            }
        }
    }

    public class RasterThumbnailBrowserAddFileEventArgs : EventArgs
    {
        public RasterThumbnailBrowserAddFileEventArgs(string fileName) { FileName = fileName; }
        public string FileName { get; }
        public bool Cancel { get; set; }
    }

    public class RasterThumbnailBrowserLoadThumbnailEventArgs : EventArgs
    {
        public RasterThumbnailBrowserLoadThumbnailEventArgs(int index) { Index = index; }
        public int Index { get; }
        public bool Cancel { get; set; }
    }

    public class RasterThumbnailBrowser : RasterImageList
    {
        public RasterCodecs Codecs { get; set; }
        public RasterImage ErrorThumbnail { get; set; }
        /// <summary>
        /// LoadingThumbnail is never shown; an item appears only once its file has loaded or
        /// failed.
        /// </summary>
        public RasterImage LoadingThumbnail { get; set; }
        public RasterSizeFlags ThumbnailSizeFlags { get; set; }
        public bool IsLoadingThumbnails { get; private set; }

        public event EventHandler<RasterThumbnailBrowserAddFileEventArgs> AddFile;
        public event EventHandler<RasterThumbnailBrowserLoadThumbnailEventArgs> LoadThumbnail;
        public event EventHandler FinishedLoadingThumbnails;

        /// <summary>Adds an item per matching file (in name order) and loads its thumbnail; the work runs from the message loop, after this call returns.</summary>
        public void LoadThumbnails(string directory, string pattern, RasterThumbnailBrowserLoadFlags flags)
        {
            if (Codecs == null) throw new InvalidOperationException("Codecs is not set.");
            IsLoadingThumbnails = true;
            var files = Directory.GetFiles(directory, pattern);
            Array.Sort(files, StringComparer.OrdinalIgnoreCase);
            Action work = () => { try { Load(files); } finally { IsLoadingThumbnails = false; FinishedLoadingThumbnails?.Invoke(this, EventArgs.Empty); } };
            // All files load in one call posted to the UI thread, so the control neither repaints
            // nor responds until every thumbnail is done, whereas the real browser loads on a
            // worker thread; without a handle the whole load runs before this method returns.
            if (IsHandleCreated) BeginInvoke(work); else work();
        }

        private void Load(string[] files)
        {
            foreach (var file in files)
            {
                var add = new RasterThumbnailBrowserAddFileEventArgs(file);
                AddFile?.Invoke(this, add);
                if (add.Cancel) continue;
                RasterImage image;
                try { image = Codecs.Load(file, (ThumbnailSizeFlags & RasterSizeFlags.Resample) != 0 ? ItemImageSize : Size.Empty); }
                catch (Exception) { image = ErrorThumbnail; }
                Items.Add(new RasterImageListItem(image, 1, Path.GetFileName(file)) { FileName = file });
                var load = new RasterThumbnailBrowserLoadThumbnailEventArgs(Items.Count - 1);
                LoadThumbnail?.Invoke(this, load);
                if (load.Cancel) break;
            }
        }
    }
}
