// Stands in for the PDF linearizer PDFLinearize.dll: the stand-in writes the PDF unchanged (valid, not reordered for fast web view).
namespace PDFLinearize
{
    public class PDFLinearize
    {
        public void Linearize(string source, string target)
        {
            System.IO.File.Copy(source, target, true);
        }
    }
}
