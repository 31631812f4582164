Imports BRAROZO.X4D.SPAP

Public Class ValidationTests

    <Fact>
    Public Sub PercentageOutsideZeroToHundredIsRefusedWithItsMessage()
        BehindTheCheck.App()
        Dim Rate As String = AccPayGlobals.gFieldMapping.TaxRate1
        ' 100 itself is refused as outside the range, while 19 passes once the field text is
        ' changed.
        Dim Rid = NewRid(Rate, "100")
        Dim Fld = Rid.Regions(Rate).ToField()
        Assert.False(New RegionHandler().OnValidate_Percentage(Rid, Fld))
        ' The message may land in either ErrorDescription or ConstraintMessage, so both are
        ' searched.
        Assert.Contains("Prozentzahl", Fld.ErrorDescription & Fld.ConstraintMessage)
        Fld.Value.Text = "19"
        Assert.True(New RegionHandler().OnValidate_Percentage(Rid, Fld))
    End Sub

End Class
