// Stands in for the IDRS .NET wrapper: the rectangle constructor the designer's wizard (026) calls.
namespace IDRSNET
{
    public partial class CIDRSRect
    {
        public CIDRSRect() { }
        public CIDRSRect(int left, int top, int right, int bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
    }
}
