Imports BRAROZO.X4D.SPAP

Public Class ConfigTests

    <Fact>
    Public Sub ProjectScriptsSetAndReadConfigurationValues()
        BehindTheCheck.App()
        Dim AccPay = AccPayGlobals.Globals.SPAP
        Assert.True(AccPay.SetConfigValueString("Context:TestCountry", "AT"))
        Assert.Equal("AT", AccPay.GetConfigValueString("Context:TestCountry", "DE"))
        Assert.Equal("DE", AccPay.GetConfigValueString("Context:NoSuchKey", "DE"))
        Assert.True(AccPay.SetConfigValueBoolean("Context:TestFlag", True))
        Assert.True(AccPay.GetConfigValueBoolean("Context:TestFlag", False))
    End Sub

End Class
