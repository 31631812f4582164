/*
 * Lists the kinds of signal and the contract runners use to get signal extensions and job and data
 * file names; PlainFolderRunner appends these extensions to base names.
 */
using System;

namespace BRAROZO.X4D.Import.Channels
{
    /// <summary>
    /// all supported signals (new and state designs)
    /// </summary>
    public enum SignalStateExtension { Scanned=0, Importing=1, Imported=2, ImportError = 3, JobFileExt = 4, DataFileExt=5 };

    /// <summary>
    /// PlainFolderRunner compares these extensions in upper case.
    /// </summary>
    public interface SignalStateExtensions
    {
        String extScanned { get; }
        String extImporting { get; }
        String extImported { get; }
        String extImportError { get; }
        String jobFileName { get; }
        String jobFileExt { get; }
        String dataFileExt { get; }
        bool isInitialized();
    }
}
