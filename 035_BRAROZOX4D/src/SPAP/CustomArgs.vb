' Declares the event handler delegates of the SPAP namespace. Each one takes the raising object
' and an argument object that carries the event data, so that the code raising an event and its
' handlers share one signature per kind of event.
Namespace SPAP

	''' <summary>
	''' ComVisible(False) keeps the delegate out of COM type export, and CLSCompliant(True) states
	''' that its signature uses only CLS types.
	''' </summary>
	<System.CLSCompliant(True)> _
	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Delegate Sub CXBoostFuncDocumentEventHandler(ByVal sender As Object, ByVal e As CXBoostFuncDocumentArgs)


	<System.Runtime.InteropServices.ComVisible(False)> _
	<System.CLSCompliant(True)> _
	public  Delegate Sub CXBoostFuncEventHandler(ByVal sender As Object, ByVal e As CXBoostFuncArgs)


	<System.CLSCompliant(True)> _
	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Delegate Sub CXBoostFuncRegionEventHandler(ByVal sender As Object, ByVal e As CXBoostFuncRegionArgs)


	<System.CLSCompliant(True)> _
	<System.Runtime.InteropServices.ComVisible(False)> _
	Public delegate Sub Verify_ReFormatRegionEventHandler(ByVal sender As Object, ByVal e As Verify_ReformatRegionArgs)


	<System.CLSCompliant(True)> _
	<System.Runtime.InteropServices.ComVisible(False)> _
	Public delegate Sub CustomOnCompleteAfterExtractionEventHandler(ByVal sender As Object, ByVal e As CustomOnCompleteAfterExtractionArgs)

End Namespace
