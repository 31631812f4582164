// The shell's catalogs that the views use: the document-visualisation contexts (for the image view's context
// menu actions) and a page-thumbnail collection (one single-page TIFF per thumbnail in a folder).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace ConfiguratorShell
{
    /// <summary>
    /// Keeps the list of visualisation contexts and, separately, the current context with its
    /// action data; adding or removing changes the list first and then raises the event, so
    /// handlers already see the updated list.
    /// </summary>
    public class DocVizContextCatalog : IDocVizContextCatalog
    {
        private readonly List<IDocVizInfo> _contexts = new List<IDocVizInfo>();
        public event EventHandler<DocVizContextLifetimeEventArgs> VizContextCreated;
        public event EventHandler<DocVizContextLifetimeEventArgs> VizContextDeleted;
        /// <summary>
        /// The wrapper is over the live list, so contexts added or removed later show through a
        /// collection obtained earlier.
        /// </summary>
        public ReadOnlyCollection<IDocVizInfo> DocVizContextList => _contexts.AsReadOnly();
        public IDocVizInfo CurrentContext { get; private set; }
        public DocVizContextActionData CurrentActionData { get; private set; }

        public void AddDocVizContext(IDocVizInfo info) { _contexts.Add(info); VizContextCreated?.Invoke(this, new DocVizContextLifetimeEventArgs(info)); }
        /// <summary>
        /// Remove takes out only the first matching entry, and the deleted event is raised even
        /// when the context was not in the list.
        /// </summary>
        public void RemoveDocVizContext(IDocVizInfo info) { _contexts.Remove(info); VizContextDeleted?.Invoke(this, new DocVizContextLifetimeEventArgs(info)); }
        public void ResetContextData() { CurrentContext = null; CurrentActionData = null; }
        /// <summary>
        /// Both values are always set together, and ResetContextData clears both to null, so the
        /// pair never mixes two different selections.
        /// </summary>
        public void SetContextData(IDocVizInfo currentContext, DocVizContextActionData data) { CurrentContext = currentContext; CurrentActionData = data; }
    }

    public class ThumbnailItem : IThumbnailItem
    {
        /// <summary>
        /// The title is one-based, so page index 0 gives "Page 1"; the tooltip is copied once here
        /// and does not follow later changes to Title.
        /// </summary>
        public ThumbnailItem(string fileName, int pageIndex) { FileName = fileName; PageIndex = pageIndex; Title = "Page " + (pageIndex + 1); Tooltip = Title; }
        public string FileName { get; }
        public int PageIndex { get; }
        public string Title { get; set; }
        public string Tooltip { get; set; }
        public bool Selected { get; set; }
        public Color HighlightColor { get; set; } = Color.LightSteelBlue;
        /// <summary>The page's own image file in the collection's folder.</summary>
        public string ThumbnailFile;
    }

    /// <summary>Thumbnails of document pages: each page is extracted to its own file in the collection's folder.</summary>
    public class ThumbnailCollection : IThumbnailCollection
    {
        /// <summary>
        /// The list position at the time of adding decides each thumbnail's file name, see
        /// AddThumbnail.
        /// </summary>
        private readonly List<ThumbnailItem> _items = new List<ThumbnailItem>();
        private readonly string _folder;
        private readonly IImageInfoService _images;

        public ThumbnailCollection(string key, string folder, IImageInfoService images)
        {
            Key = key; _folder = folder; _images = images;
            // CreateDirectory does nothing if the folder already exists, so several collections
            // may share one folder.
            Directory.CreateDirectory(folder);
        }

        public string Key { get; }
        public object Tag { get; set; }
        public string GetThumbnailDirectory() => _folder;
        public IThumbnailItem this[int index] => _items[index];
        public int Count => _items.Count;
        public bool IsReadOnly => false;

        public IThumbnailItem AddThumbnail(string tiffFile, int pageIndex)
        {
            // The file name is the current item count padded to four digits: the third thumbnail,
            // added when Count is 2, becomes "0002.tif" in the folder.
            var item = new ThumbnailItem(tiffFile, pageIndex) { ThumbnailFile = Path.Combine(_folder, string.Format("{0:D4}.tif", _items.Count)) };
            // The page is extracted before the item is added, so if extraction throws, the
            // collection is left unchanged.
            _images.ExtractPage(tiffFile, pageIndex, item.ThumbnailFile);
            _items.Add(item);
            return item;
        }
        /// <summary>
        /// Matches the source path exactly and case-sensitively together with the page index;
        /// returns null when nothing matches.
        /// </summary>
        public IThumbnailItem FindThumbnail(string tiffFile, int pageIndex) => _items.Find(i => i.FileName == tiffFile && i.PageIndex == pageIndex);
        /// <summary>By the thumbnail's own file (as the thumbnail browser names it).</summary>
        public IThumbnailItem FindThumbnail(string fileName) => _items.Find(i => string.Equals(Path.GetFullPath(i.ThumbnailFile), Path.GetFullPath(fileName), StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// Items must come through AddThumbnail so that each one gets its own extracted file.
        /// </summary>
        public void Add(IThumbnailItem item) => throw new NotSupportedException("Use AddThumbnail.");
        public void Clear() => _items.Clear();
        /// <summary>
        /// The as-cast turns items of other IThumbnailItem types into null, so they are never found
        /// and never removed.
        /// </summary>
        public bool Contains(IThumbnailItem item) => _items.Contains(item as ThumbnailItem);
        /// <summary>
        /// Copies in list order starting at index; the array indexer throws if the array is too
        /// short.
        /// </summary>
        public void CopyTo(IThumbnailItem[] array, int index) { foreach (var i in _items) array[index++] = i; }
        public bool Remove(IThumbnailItem item) => _items.Remove(item as ThumbnailItem);
        /// <summary>
        /// Yields from the live list, so changing the collection while enumerating makes the list's
        /// enumerator throw.
        /// </summary>
        public IEnumerator<IThumbnailItem> GetEnumerator() { foreach (var i in _items) yield return i; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
