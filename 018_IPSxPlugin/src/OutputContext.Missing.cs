// The missing part of the partial class OutputContext: taking an image of the stream into the document's pages (or into the
// console helper's image folder), and the preparation of the pages on several threads before the document is formatted (written from its callers).
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using IDRSNET;
using IPSxCore;

namespace IPSxPlugin
{
  public partial class OutputContext
  {
    /// <summary>
    /// Adds the image as the next page of the open document (begun on its first page); for the console helper the image is
    /// saved into the folder &lt;output&gt;.Images, whose files its configuration lists.
    /// </summary>
    private bool AddImage(IPSxCore.Image image)
    {
      if (image == null || !image.HasIdrsImage)
        return false;
      if (!this.created)
        this.BeginDocument();
      if (this.isUsingPluginLauncher)
      {
        string file = Path.Combine(Directory.CreateDirectory(this.outputPath + ".Images").FullName, this._files.Count.ToString("D4") + ".tif");
        image.IdrsImage.Save(file, FileFormat.TIFFLZW);
        this._files.Add(file);
        return true;
      }
      this.pages.Add(new CPage(Idrs.Instance, image.IdrsImage));
      return true;
    }

    /// <summary>Binarises the pages that have no black-and-white image yet, on settings.Threads threads.</summary>
    private void Execute()
    {
      Parallel.ForEach(this.pages.Where(p => p.BlackAndWhiteImage == null).ToList(), new ParallelOptions { MaxDegreeOfParallelism = this.settings.Threads },
        page => this.Binarize(page, page.Image));
    }
  }
}
