Imports BRAROZO.X4D.SPAP

Public Class ConstraintTests

    ''' <summary>
    ''' Every region of the result becomes a field keyed by its name. This is the field set a
    ''' constraint receives once it is wrapped in a RegionsDictionary.
    ''' </summary>
    Private Shared Function Fields(ByVal Rid As Zendelor.AddIn.DRID.RID) As Zendelor.AddIn.FieldDictionary
        Dim Dict As New Zendelor.AddIn.FieldDictionary
        For Each R As Zendelor.AddIn.DRID.Region In Rid.Regions
            Dict.Add(R.Name, R.ToField())
        Next
        Return Dict
    End Function

    ''' <summary>
    ''' The result holds every amount field the net constraint reads, with the unused discount,
    ''' charges and net amounts present but empty. Leaving one out aborts the constraint, as a later
    ''' test shows.
    ''' </summary>
    Private Shared Function Invoice(ByVal ValueOfGoods As String, ByVal ExtraCharge As String, ByVal Net As String) As Zendelor.AddIn.DRID.RID
        Dim M = AccPayGlobals.gFieldMapping
        Return NewRid(M.ValueOfGoods, ValueOfGoods, M.Discount, "", M.ExtraCharges1, ExtraCharge, M.ExtraCharges2, "", M.ExtraCharges3, "",
                      M.NetAmount1, Net, M.NetAmount2, "", M.NetAmount3, "", M.NetAmount4, "")
    End Function

    <Fact>
    Public Sub NetAmountsThatMissTheValueOfGoodsMarkTheFields()
        BehindTheCheck.App()
        ' 100.00 of goods plus 5.00 extra charge is 105.00, but the net amount is 90.00.
        Dim Rid = Invoice("100.00", "5.00", "90.00")
        Dim Net = Rid.Regions(AccPayGlobals.gFieldMapping.NetAmount1).ToField()
        ' The return value stays ValidationOK even though the sums disagree. The mismatch shows
        ' only on the net field, which keeps its extracted state and carries a description naming
        ' Netto.
        Assert.Equal(Zendelor.AddIn.EValidatingConstraintReturnValue.ValidationOK, New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Equal(Zendelor.AddIn.DRID.EState.riExtracted, Net.State)
        Assert.Contains("Netto", Net.ErrorDescription)
    End Sub

    <Fact>
    Public Sub NetAmountsThatMakeUpTheValueOfGoodsStayValid()
        BehindTheCheck.App()
        ' 105.01 against 100.00 + 5.00 = 105.00 is off by one cent and still validates, so the
        ' comparison allows at least that much difference.
        Dim Rid = Invoice("100.00", "5.00", "105.01")
        Dim Net = Rid.Regions(AccPayGlobals.gFieldMapping.NetAmount1).ToField()
        Call New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid)))
        Assert.Equal(Zendelor.AddIn.DRID.EState.riValidated, Net.State)
    End Sub

    <Fact>
    Public Sub AFieldMissingFromTheDocumentAbortsTheConstraint()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        ' The discount and extra charge fields are not in the result at all, not merely empty.
        Dim Rid = NewRid(M.ValueOfGoods, "100.00", M.NetAmount1, "90.00")
        ' A missing field makes the handler throw rather than return a failed result. The message
        ' names the unknown region.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() New ConstraintHandler().FieldConstrain_NetValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Contains("Unknown region", ex.Message)
    End Sub

    <Fact>
    Public Sub AnEmptyServiceDateIsMarkedByItsConstraint()
        BehindTheCheck.App()
        Dim Rid = NewRid(AccPayGlobals.gFieldMapping.ServiceDate, "")
        ' An empty date does not throw.
        Call New ConstraintHandler().FieldConstrain_CheckServiceDate(Rid, New RegionsDictionary(Fields(Rid)))
        Dim ServiceDate = Rid.Regions(AccPayGlobals.gFieldMapping.ServiceDate).ToField()
        ' The field is marked with the user-approved state together with a failed-constraint
        ' error. The date stays empty and the error is recorded on the field.
        Assert.Equal(Zendelor.AddIn.DRID.EState.riApprovedByUser, ServiceDate.State)
        Assert.Equal(Zendelor.AddIn.DRID.EError.riConstraintFailed, ServiceDate.ErrorState)
    End Sub

    <Fact>
    Public Sub ACodeThatIsNoSiretCodeMarksBothFieldsWithTheMessage()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CountrySpecificCode, "12345", M.CreditorCountry, "FR")
        ' Five digits cannot be a valid SIRET under FR. The constraint returns vcrvSetInvalid and
        ' writes its message to both the code field and the country field, so either one shows the
        ' reason.
        Assert.Equal(Zendelor.AddIn.EValidatingConstraintReturnValue.vcrvSetInvalid, New ConstraintHandler().FieldConstrain_CheckCountrySpecificCode(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Contains("SIRET", Rid.Regions(M.CountrySpecificCode).ToField().ConstraintMessage)
        Assert.Contains("SIRET", Rid.Regions(M.CreditorCountry).ToField().ConstraintMessage)
    End Sub

    <Fact>
    Public Sub AGrossAmountOfNetPlusVatIsRight()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        ' net 100 + 5 extra charge, 19 % VAT
        Dim Rid = NewRid(M.ValueOfGoods, "100.00", M.Discount, "", M.ExtraCharges1, "5.00", M.ExtraCharges2, "", M.ExtraCharges3, "",
                         M.TaxAmount1, "19.95", M.TaxAmount2, "", M.TaxAmount3, "", M.TaxAmount4, "", M.GrossAmount, "124.95")
        ' 19 % of 100.00 + 5.00 is 19.95, and 105.00 + 19.95 = 124.95, so the gross amount matches
        ' exactly.
        Dim Gross = Rid.Regions(M.GrossAmount).ToField()
        Assert.Equal(Zendelor.AddIn.EValidatingConstraintReturnValue.ValidationOK, New ConstraintHandler().FieldConstrain_GrossAmountValueOfGoodsExtraCharges(Rid, New RegionsDictionary(Fields(Rid))))
        Assert.Equal(Zendelor.AddIn.DRID.EState.riValidated, Gross.State)
    End Sub

    <Fact>
    Public Sub PositionNumbersCountTheRowsAndTakeTheirSheet()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid()
        ' The position table gets one column and two rows. Only the second row gets a bounding box
        ' and a sheet reference, so the sheet index seen later can only come from that row.
        Dim Positions = Rid.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable).ToTable()
        Positions.Columns.Create(M.PosNumber, Zendelor.AddIn.DRID.ERegionType.riField)
        Positions.Rows.Create(-1)
        Dim Second = Positions.Rows.Create(-1)
        Second.BoundingBox.SetCoordinates(10, 200, 500, 220)
        Second.SetSheetRef(1, Zendelor.AddIn.DRID.ESheetSide.riFrontSide)
        ' the engine hands a column over as the array of its cells
        Dim Dict As New Zendelor.AddIn.FieldDictionary
        ' The column goes in as an array of its two cells in row order, as the engine passes a
        ' table column.
        Dict.Add(M.PosNumber, New Zendelor.AddIn.DRID.Field() {Positions.Rows(0).Regions(M.PosNumber).ToField(), Second.Regions(M.PosNumber).ToField()})
        Call New ConstraintHandler().FieldConstrain_SetPosNumber(Rid, New RegionsDictionary(Dict))
        ' Numbers follow the order of the cells in the array, starting at 1. The second cell also
        ' takes sheet 1 from its row.
        Assert.Equal("1", Positions.Rows(0).Regions(M.PosNumber).ToField().Value.Text)
        Assert.Equal("2", Second.Regions(M.PosNumber).ToField().Value.Text)
        Assert.Equal(1, Second.Regions(M.PosNumber).ToField().SheetIndex)
    End Sub

    <Fact>
    Public Sub ATaxAmountOnALineWithoutNetAmountLeavesTheRateEmpty()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Group = AccPayGlobals.Globals.SPAP.Config.EnabledFields.GroupPosTax
        ' a project with line taxes (this one has none enabled)
        Group.IsEnabled = True : M.PosTaxAmount = "PosTaxAmount" : M.PosTaxRate = "PosTaxRate"
        ' The enabled flag and the mapped names are shared state read by every test, so Finally
        ' puts them back to the project's own empty settings.
        Try
            Dim Rid = NewRid(M.PosTotalNetAmount, "0.00", M.PosTaxAmount, "19.00", M.PosTaxRate, "", M.CreditorCountry, "DE")
            Call New ConstraintHandler().FieldConstrain_SetPosTaxRateOrPosTaxAmount(Rid, New RegionsDictionary(Fields(Rid)))
            ' With a net amount of 0.00, no rate is derived from the 19.00 tax, and the rate field
            ' stays empty.
            Assert.Equal("", Rid.Regions(M.PosTaxRate).ToField().Value.Text)
        Finally
            Group.IsEnabled = False : M.PosTaxAmount = "" : M.PosTaxRate = ""
        End Try
    End Sub

    <Fact>
    Public Sub ALineColumnShorterThanTheTaxAmountsDoesNotAbortTheTaxCheck()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Group = AccPayGlobals.Globals.SPAP.Config.EnabledFields.GroupPosTax
        Group.IsEnabled = True : M.PosTaxAmount = "PosTaxAmount" : M.PosTaxRate = "PosTaxRate"
        Try
            ' The regions named Net1, Tax1, Tax2 and Rate1 serve as the cells of the three line
            ' columns.
            Dim Rid = NewRid(M.CreditorCountry, "DE", "Net1", "200.00", "Tax1", "10.00", "Tax2", "5.00", "Rate1", "19.00")
            Dim Cell = Function(Name As String) Rid.Regions(Name).ToField()
            ' two tax amounts, but one net amount and one rate
            Dim Dict As New Zendelor.AddIn.FieldDictionary
            Dict.Add(M.CreditorCountry, Cell(M.CreditorCountry))
            Dict.Add(M.PosTotalNetAmount, New Zendelor.AddIn.DRID.Field() {Cell("Net1")})
            Dict.Add(M.PosTaxAmount, New Zendelor.AddIn.DRID.Field() {Cell("Tax1"), Cell("Tax2")})
            Dict.Add(M.PosTaxRate, New Zendelor.AddIn.DRID.Field() {Cell("Rate1")})
            ' Two tax cells against one net cell and one rate cell must not end in an index error.
            ' The check still returns ValidationOK.
            Assert.Equal(Zendelor.AddIn.EValidatingConstraintReturnValue.ValidationOK, New ConstraintHandler().FieldConstrain_CheckPosTax(Rid, New RegionsDictionary(Dict)))
        Finally
            Group.IsEnabled = False : M.PosTaxAmount = "" : M.PosTaxRate = ""
        End Try
    End Sub

    <Fact>
    Public Sub ARecognisedReferenceDateGivesTheNetPaymentDate()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Config = AccPayGlobals.Globals.SPAP.Config
        ' a project with payment terms (this one has none enabled)
        Config.EnabledFields.GroupPaymentTarget.IsEnabled = True
        ' The payment-term fields are given names only for this test, and every one of them must
        ' exist in the result because the constraint reads them all.
        M.PaymentTarget1Amount = "Valuta1Betrag" : M.PaymentTarget1Date = "Valuta1Datum" : M.PaymentTarget1Percent = "Valuta1Prozent" : M.PaymentTarget1Days = "Valuta1Tage"
        M.PaymentTarget2Amount = "Valuta2Betrag" : M.PaymentTarget2Date = "Valuta2Datum" : M.PaymentTarget2Percent = "Valuta2Prozent" : M.PaymentTarget2Days = "Valuta2Tage"
        M.PaymentTargetNetDate = "ValutaNettoDatum" : M.PaymentTargetNetDays = "ValutaNettoTage"
        Try
            ' The configuration flag decides whether the scan date or the document date is the
            ' reference. Using the same flag here puts the date in whichever field the constraint
            ' reads.
            Dim ReferenceDate = If(Config.gl_XValuta_ScanDateAsReference, M.ScanDate, M.DocumentDate)
            Dim Rid = NewRid(M.GrossAmount, "119.00", ReferenceDate, "01.02.2026", M.PaymentTarget1Amount, "", M.PaymentTarget1Date, "", M.PaymentTarget1Percent, "", M.PaymentTarget1Days, "",
                             M.PaymentTarget2Amount, "", M.PaymentTarget2Date, "", M.PaymentTarget2Percent, "", M.PaymentTarget2Days, "",
                             M.PaymentTargetNetDate, "", M.PaymentTargetNetDays, "30")
            ' read from the document, not yet validated
            Rid.Regions(ReferenceDate).ToField().State = Zendelor.AddIn.DRID.EState.riExtracted
            Call New ConstraintHandler().FieldConstrain_CheckPaymentConditions(Rid, New RegionsDictionary(Fields(Rid)))
            ' With 30 net days from 01.02.2026, a net payment date is expected to be written. Only
            ' its presence is asserted, not its value.
            Assert.NotEqual("", Rid.Regions(M.PaymentTargetNetDate).ToField().Value.Text)
        Finally
            Config.EnabledFields.GroupPaymentTarget.IsEnabled = False
            M.PaymentTarget1Amount = "" : M.PaymentTarget1Date = "" : M.PaymentTarget1Percent = "" : M.PaymentTarget1Days = ""
            M.PaymentTarget2Amount = "" : M.PaymentTarget2Date = "" : M.PaymentTarget2Percent = "" : M.PaymentTarget2Days = ""
            M.PaymentTargetNetDate = "" : M.PaymentTargetNetDays = ""
        End Try
    End Sub

End Class
