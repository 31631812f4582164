Imports System.Windows.Forms
Imports BRAROZO.X4D.SPAP
Imports BRAROZO.ALRITO.SPAP

''' <summary>Field approval against the creditor's confirmation rule (a clearing field stored from the verifier).</summary>
Public Class ApprovalTests

    <Fact>
    Public Sub AFieldTheCreditorWantsConfirmedIsNotApprovedByDefault()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4711", M.InvoiceNumber, "2024-17")
        Dim Fld = Rid.Regions(M.InvoiceNumber).ToField()
        ' the user picks the invoice number of a creditor-4711 invoice in the booster window and stores it as to be confirmed
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  Dim F = Application.OpenForms.OfType(Of FrmBoost)().FirstOrDefault()
                                  If F Is Nothing OrElse Not F.Visible Then Return
                                  Tick.Stop()
                                  F.BtnOk.PerformClick()
                              End Sub
        Tick.Start()
        Dim Values As CFrmREData = Nothing
        Assert.True(B.ShowSimpleBoosterDialog(Rid, Fld, Values, B.GetErrorPattern(0, "Bestätigung"), B.GetErrorPattern(0, "Kommentar"), Nothing, B.GetErrorPattern(0, ""), B.GetErrorPattern(0, "Ok"), B.GetErrorPattern(0, "Abbruch")))
        Dim Msg As String = ""
        Assert.True(B.SetClearingField("1", "Rechnungsnummer prüfen", Msg))

        Assert.False(New RegionHandler().OnApprove_IField(Rid, Fld, True, True, False))
        Dim Other = NewRid(M.CreditorId, "0815", M.InvoiceNumber, "2024-17")
        Assert.True(New RegionHandler().OnApprove_IField(Other, Other.Regions(M.InvoiceNumber).ToField(), True, True, False))
        B.GetClearingFieldInformation(Rid, Fld)
        Assert.True(B.DeleteClearingField(Msg))
        Assert.True(New RegionHandler().OnApprove_IField(Rid, Fld, True, True, False))
    End Sub

End Class
