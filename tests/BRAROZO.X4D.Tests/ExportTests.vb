Imports BRAROZO.X4D.SPAP

''' <summary>Export shaping: the result the export writes is built from the invoice's result.</summary>
Public Class ExportTests

    <Fact>
    Public Sub TheNormalResultOutCarriesTheInvoiceFields()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim ResultIn = NewRid(M.InvoiceNumber, "2024-17", M.CreditorId, "4711")
        ' the export definition's result, with its messages field
        Dim ResultOut = NewRid()
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
        Assert.True(New DocumentHandler().OnExport_Invoices(Nothing, ResultIn, ResultOut))
        Assert.Equal("2024-17", ResultOut.Regions(M.InvoiceNumber).ToField().Value.Text)
        Assert.Equal("4711", ResultOut.Regions(M.CreditorId).ToField().Value.Text)
    End Sub

    <Fact>
    Public Sub AnOutputResultThatHoldsTheFieldAlreadyGetsItsValue()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim ResultIn = NewRid(M.InvoiceNumber, "2024-18", M.CreditorId, "4712")
        ' the export definition's result already holds the creditor field
        Dim ResultOut = NewRid(M.CreditorId, "")
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
        Assert.True(New DocumentHandler().OnExport_Invoices(Nothing, ResultIn, ResultOut))
        Assert.Equal("4712", ResultOut.Regions(M.CreditorId).ToField().Value.Text)
    End Sub

End Class
