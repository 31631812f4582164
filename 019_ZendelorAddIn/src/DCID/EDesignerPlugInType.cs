using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	// Type of a designer PlugIn
	[ComVisible(false)]
	public enum EDesignerPlugInType
	{
		// Region PlugIn, for executing region editor
		ciPIRegion = 0,
		// Document Plugin, for executing document editor
		ciPIDocument = 1,
		// Custom Region PlugIn, for executing editor for a custom region
		ciPICustomRegion = 2,
		// OCR Plugin, for executing OCR supervisor
		ciPIOCR = 3,
		// Enhancement PlugIn, for executing post processing editor
		ciPIEnhancement = 4,
		// Decision PlugIn, for executing decision editor
		ciPIDecision = 5,
	}
}
