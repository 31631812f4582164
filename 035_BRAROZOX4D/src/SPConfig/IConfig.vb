' Defines the contract for a configuration object. It can be loaded from and saved to a file, a
' named CID item or a DGraph, and it can be cleared. ConfigType reports whether the object holds
' parameter data or language data.
Namespace SPConfig

    Public Enum ConfigTypes
        ParameterConfig = 0
        LanguageConfig = 1
    End Enum

    Public Interface IConfig
        Function LoadFromFile(ByVal filePath As String) As Zendelor.LibDGraph2.Interop.EPersistFormat
        Sub LoadFromCID(ByVal cid As Zendelor.DCID.Interop.CID, ByVal itemName As String)
        Sub LoadFromGraph(ByVal graph As Zendelor.LibDGraph2.Interop.DGraph)
        Sub SaveToFile(ByVal filePath As String, ByVal fileFormat As Zendelor.LibDGraph2.Interop.EPersistFormat)
        Sub SaveToCID(ByVal cid As Zendelor.DCID.Interop.CID, ByVal itemName As String)
        Function SaveToGraph() As Zendelor.LibDGraph2.Interop.DGraph
        Sub Clear()
        Property WriteFormattedXML() As Boolean
        ReadOnly Property ConfigType() As ConfigTypes
    End Interface

End Namespace
