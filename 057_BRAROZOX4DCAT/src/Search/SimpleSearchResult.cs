using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.Search;
using System.Runtime.InteropServices.ComTypes;

namespace BRAROZO.X4D.CAT.Search
{
}
