/*
 * A collection of thumbnails that adds one for a TIFF file's page and finds one by file and page,
 * by file name alone, or by position. It also carries a key, a settable tag and a thumbnail
 * directory.
 */
using System.Collections;
using System.Collections.Generic;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IThumbnailCollection : ICollection<IThumbnailItem>
    {
        string Key { get; }

        string GetThumbnailDirectory();

        IThumbnailItem AddThumbnail(string tiffFile, int pageIndex);
        IThumbnailItem FindThumbnail(string tiffFile, int pageIndex);
        IThumbnailItem FindThumbnail(string fileName);

        IThumbnailItem this[int index] { get; }

        object Tag { get; set; }
    }
}
