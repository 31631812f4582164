// Stands in for the IDRS OCR SDK .NET wrapper: the members that the project designer (026) calls (runs only on Windows).
using System;

namespace IDRSNET
{
    public partial class CImage
    {
        public dynamic Load(params object[] args) { throw new NotImplementedException(); }
    }
}
