Imports BRAROZO.X4D.SPAP

Public Class InitialiseTests

    <Fact>
    Public Sub GetInstanceAndConnectAreRefusedWithoutLicence()
        ' BehindTheCheck.App() is called first so that its Refusal gets filled in, and the test
        ' expects that refusal to name the missing Context_AccPay licence.
        BehindTheCheck.App()
        Assert.Contains("No license Context_AccPay found", BehindTheCheck.Refusal.ToString())
        Dim App = Host.App()
        ' Connecting on a plain Host.App() must throw an ApplicationException with the same
        ' message.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() AccPayGlobals.Globals.SPAP.Connect(App, New Zendelor.AddIn.ObjectFactory(App)))
        Assert.Equal("No license Context_AccPay found", ex.Message)
    End Sub

    <Fact>
    Public Sub LicenceDecodeGivesNoLicenceOnTheRuntime()
        Dim App = Host.App()
        Assert.Equal("", SPCore.modLicensing.GetLicenseParameterValue("Context_AccPay", App))
        Assert.False(SPCore.modLicensing.LicenseParameterExists("SPAPLineItems", App))
    End Sub

End Class
