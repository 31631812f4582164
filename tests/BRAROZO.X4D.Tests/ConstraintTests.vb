Imports BRAROZO.X4D.SPAP

Public Class ConstraintTests

    Private Shared Function Fields(ByVal Rid As Zendelor.AddIn.DRID.RID) As Zendelor.AddIn.FieldDictionary
        Dim Dict As New Zendelor.AddIn.FieldDictionary
        For Each R As Zendelor.AddIn.DRID.Region In Rid.Regions
            Dict.Add(R.Name, R.ToField())
        Next
        Return Dict
    End Function

    Private Shared Function Invoice(ByVal ValueOfGoods As String, ByVal ExtraCharge As String, ByVal Net As String) As Zendelor.AddIn.DRID.RID
        Dim M = AccPayGlobals.gFieldMapping
        Return NewRid(M.ValueOfGoods, ValueOfGoods, M.Discount, "", M.ExtraCharges1, ExtraCharge, M.ExtraCharges2, "", M.ExtraCharges3, "",
                      M.NetAmount1, Net, M.NetAmount2, "", M.NetAmount3, "", M.NetAmount4, "")
    End Function

    <Fact>
    Public Sub NetAmountsThatMissTheValueOfGoodsMarkTheFields()
        BehindTheCheck.App()
        Dim Rid = Invoice("100.00", "5.00", "90.00")
        Dim Net = Rid.Regions(AccPayGlobals.gFieldMapping.NetAmount1).ToField()
        Assert.Equal(Zendelor.AddIn.EValidatingConstraintReturnValue.ValidationOK, New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Equal(Zendelor.AddIn.DRID.EState.riExtracted, Net.State)
        Assert.Contains("Netto", Net.ErrorDescription)
    End Sub

    <Fact>
    Public Sub NetAmountsThatMakeUpTheValueOfGoodsStayValid()
        BehindTheCheck.App()
        Dim Rid = Invoice("100.00", "5.00", "105.01")
        Dim Net = Rid.Regions(AccPayGlobals.gFieldMapping.NetAmount1).ToField()
        Call New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid)))
        Assert.Equal(Zendelor.AddIn.DRID.EState.riValidated, Net.State)
    End Sub

    <Fact>
    Public Sub AFieldMissingFromTheDocumentAbortsTheConstraint()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.ValueOfGoods, "100.00", M.NetAmount1, "90.00")
        Dim ex = Assert.Throws(Of ApplicationException)(Function() New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Contains("Unknown region", ex.Message)
    End Sub

End Class
