using System.Runtime.InteropServices;

namespace DContextEngine
{
    // define a delegate
    /// <summary>
    /// See CandidateCheckArgs
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    [ComVisible(false)]
    public delegate void CandidateCheckEventHandler(object sender, CandidateCheckArgs e);


}
