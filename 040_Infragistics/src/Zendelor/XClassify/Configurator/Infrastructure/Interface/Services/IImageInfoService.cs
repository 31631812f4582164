/*
 * Declares queries on an image file by path: page count, and width and height per page index. It
 * can also extract a page to a destination file, return a page's raw bytes, or check the whole
 * image.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IImageInfoService
    {
        int GetPageCount(string filePath);
        int GetPageWidth(string filePath, int pageIndex);
        int GetPageHeight(string filePath, int pageIndex);
        long ExtractPage(string filePath, int pageIndex, string dstFilePath);
        byte[] GetPageData(string filePath, int pageIndex);
        void CheckImage(string filePath);
    }
}
