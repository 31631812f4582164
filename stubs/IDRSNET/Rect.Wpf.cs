// Stands in for the IDRS .NET wrapper: the rectangle type the designer's auto-learning pages keep.
namespace IDRSNET
{
    public partial class CIDRSRect
    {
        public int Left { get; set; }
        public int Top { get; set; }
        public int Right { get; set; }
        public int Bottom { get; set; }
    }
}
