using Zendelor.DRID.Interop;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    // The rest of the partial RIDRectImpl: IRect.Assign, which the class's other files leave out.
    public partial class RIDRectImpl
    {
        public void Assign(IRect source)
        {
            SetCoordinates(source.Left, source.Top, source.Right, source.Bottom);
        }
    }
}
