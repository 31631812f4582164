/*
 * Declares a handler delegate for GetTrainingIdArgs events, hidden from COM.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [ComVisible(false)]
    public delegate void GetTrainingIdEventHandler(object sender, GetTrainingIdArgs e);
}
