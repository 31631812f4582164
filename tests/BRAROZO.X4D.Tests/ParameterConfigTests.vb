Imports BRAROZO.X4D.SPConfig

''' <summary>The solution package's parameter configuration, saved to and read back from its data tree.</summary>
Public Class ParameterConfigTests

    ''' <summary>
    ''' Builds one serialized parameter the way the loader takes it: key, type name and value, all
    ''' as text.
    ''' </summary>
    Private Shared Function Param(ByVal Key As String, ByVal Type As String, ByVal Value As String) As SerializedParam
        Dim P As New SerializedParam
        P.Key = Key
        P.Type = Type
        P.Value = Value
        Return P
    End Function

    <Fact>
    Public Sub ParametersSurviveTheirDataTree()
        Dim Config As New ParameterConfig
        ' The types arrive as text and must come back typed: 250 as an Integer and TRUE as a
        ' Boolean.
        Config.LoadFromSerializedParams({Param("DefaultCurrency", "STRING", "CHF"), Param("MaxPositions", "INTEGER", "250"), Param("UseLineItems", "BOOLEAN", "TRUE")})
        Dim Graph = Config.SaveToGraph()

        Dim Read As New ParameterConfig
        Read.LoadFromGraph(Graph)
        Assert.Equal("CHF", Read.GetConfigParam(Of ConfigParamString)("DefaultCurrency").Value)
        Assert.Equal(250, Read.GetConfigParam(Of ConfigParamInteger)("MaxPositions").Value)
        Assert.True(Read.GetConfigParam(Of ConfigParamBoolean)("UseLineItems").Value)
        ' Version is not among the loaded parameters, yet the config read back from the graph
        ' reports 2.1.0.
        Assert.Equal("2.1.0", Read.Version)
    End Sub

End Class
