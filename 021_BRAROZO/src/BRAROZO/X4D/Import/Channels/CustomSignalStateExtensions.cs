/*
 * Validates and normalizes the extensions that mark a batch's signal states (scanned, importing,
 * imported, error), plus optional job and data file extensions. The constructor throws when any
 * state extension is null or empty, adds a leading dot where one is missing, and stores each value
 * in a private field. Read-only properties expose the stored values, and isInitialized reports the
 * flag set at the end of the constructor.
 */
namespace BRAROZO.X4D.Import.Channels
{
	using System;

    public class CustomSignalStateExtensions : SignalStateExtensions
    {
    	private const string CNAME = "CustomSignalStateExtensions";
        private String pExtScanned;
        public String extScanned { get { return pExtScanned; } }
        private String pExtImporting;
        public String extImporting{ get{ return pExtImporting; } }
        private String pExtImported;
        public String extImported { get { return pExtImported; } }
        private String pExtImportError;
        public String extImportError { get { return pExtImportError; } }
        private String pJobFileName;
        public String jobFileName { get { return pJobFileName; } }
        private String pJobFileExt;
        public String jobFileExt { get { return pJobFileExt; } }
        private String pDataFileExt;
        public String dataFileExt { get { return pDataFileExt; } }

        private Boolean initOK = false;

        public CustomSignalStateExtensions(String extScanned, String extImporting, String extImported, String extImportError, String jobFileName,  String jobFileExt, String dataFileExt)
        {
            // The non-short-circuit | still runs every comparison, and comparing to null cannot
            // throw, so this is safe before the Length checks below.
            if(extScanned == null | extImporting == null | extImported == null | extImportError == null) throw new System.Exception("CustomSignalStateExtensions At least one signal extension is empty!");
            if (extScanned.Length == 0 | extImporting.Length == 0 | extImported.Length == 0 | extImportError.Length == 0 ) throw new System.Exception("CustomSignalStateExtensions At least one signal extension is empty!");
		    //Extensions must start with a dot
            if(!extScanned.StartsWith(".")) extScanned = "." + extScanned;
            pExtScanned = extScanned;
            if (!extImporting.StartsWith(".")) extImporting = "." + extImporting;
            pExtImporting = extImporting;
            if (!extImported.StartsWith(".")) extImported = "." + extImported;
            pExtImported = extImported;
            if (!extImportError.StartsWith(".")) extImportError = "." + extImportError;
            pExtImportError = extImportError;
            pJobFileName = jobFileName;
            // The job file extension is stored only when a job file name is given and the
            // extension is non-empty; otherwise pJobFileExt stays null.
            if (pJobFileName != null) if(!string.IsNullOrEmpty(jobFileExt))
            {
			      if(!jobFileExt.StartsWith(".")) jobFileExt = "." + jobFileExt;
                  pJobFileExt = jobFileExt;
            }
		    // A null data file extension is kept as null, while an empty string becomes ".".
		    if(dataFileExt != null) if(!dataFileExt.StartsWith(".")) dataFileExt = "." + dataFileExt;
            pDataFileExt = dataFileExt;
            initOK = true;
        }

        public bool isInitialized()
        {
            return initOK;
        }
    }

}
