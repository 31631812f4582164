' Holds string constants shared across the package: names for analysis and verification steps, the
' package name, an internal identifier, a table name, and queue support identifiers that map to
' verification step names.
Namespace SPAP.Constants

Friend Module GlobalConstants

    Friend Const Analyze As String = "Analyze"
    Friend Const AnalyzeOEM As String = "AnalyzeOEM"
    Friend Const PackageName As String = "SPAP"
    Friend Const SF2Internal As String = "SPAPintSPAP"
    Friend Const UnregisteredProperties As String = "UnregisteredProperties"
    Friend Const Verify As String = "Verify"
    Friend Const WOM_DBTable_Training = "CustomSearch"

    Friend Const QueueDocSeparatorSupport = "Verify3"
    Friend Const QueueVerificationSupport = "Verify1"
    Friend Const QueueWait1Support = "Verify2"
    Friend Const QueueWait2Support = "Verify2"
    Friend Const Dactylogram = "DACTYLOGRAM"

End Module 'Constants

End Namespace
