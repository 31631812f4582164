Imports BRAROZO.X4D.SPAP

''' <summary>The XBooster's post-processing rules per creditor, as the Verify menus store them and the invoice completion runs them.</summary>
Public Class BoosterRuleTests

    <Fact>
    Public Sub ACreditorsExchangeRuleRunsOnItsInvoicesOnly()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4711", M.InvoiceNumber, "2024-17", M.OrderNumber, "4500012345")
        Dim Msg As String = ""
        ' the user is on an invoice of creditor 4711: invoice and order number are swapped on this creditor's invoices
        Assert.Equal(-1, B.GetClearingFieldInformation(Rid, Rid.Regions(M.InvoiceNumber)))
        Assert.True(B.SetPipedXBoostField("7", "1", "Exchange", "", "", "", M.OrderNumber, "", M.InvoiceNumber, Msg))
        Assert.True(B.IsXBoostField(Rid.Regions(M.InvoiceNumber)))
        Assert.Contains(M.InvoiceNumber, B.GetXBoostFieldInformationOfCreditor(B.GetErrorPattern(157, "Nachbearbeitung für |1~S|2~S"), B.GetErrorPattern(158, "Keine Nachbearbeitung für |1~S")))

        Assert.Equal(1, B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False))
        Assert.Equal("4500012345", Rid.Regions(M.InvoiceNumber).ToField().Value.Text)
        Assert.Equal("2024-17", Rid.Regions(M.OrderNumber).ToField().Value.Text)

        Dim Other = NewRid(M.CreditorId, "0815", M.InvoiceNumber, "2024-17", M.OrderNumber, "4500012345")
        Assert.Equal(0, B.int_ExecuteBooster(Nothing, Other, M.CreditorId, False))
        Assert.Equal("2024-17", Other.Regions(M.InvoiceNumber).ToField().Value.Text)

        B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False)
        Assert.True(B.DeleteXBoostFields(Msg))
        Assert.False(B.IsXBoostField(Rid.Regions(M.InvoiceNumber)))
    End Sub

    <Fact>
    Public Sub ASearchRuleKeepsWhatItsRegularExpressionFindsInAField()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4713", M.CreditorIBAN, "iban: de89370400440532013000")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.CreditorIBAN))
        ' the creditor's IBAN field keeps the German IBAN its text holds (case ignored)
        Assert.True(B.SetPipedXBoostField("3", "1", "DE[0-9]{20}", "", "", "", M.CreditorIBAN, "", M.CreditorIBAN, Msg))
        Try
            B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False)
            Assert.Equal("de89370400440532013000", Rid.Regions(M.CreditorIBAN).ToField().Value.Text)
            Dim Other = NewRid(M.CreditorId, "4713", M.CreditorIBAN, "AT611904300234573201")
            B.int_ExecuteBooster(Nothing, Other, M.CreditorId, False)
            Assert.Equal("AT611904300234573201", Other.Regions(M.CreditorIBAN).ToField().Value.Text)
        Finally
            B.DeleteXBoostFields(Msg)
        End Try
    End Sub

    <Fact>
    Public Sub APipedRuleTakesASubexpressionOfAField()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4714", M.CreditorIBAN, "DE89370400440532013000")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.CreditorIBAN))
        ' the account number of a German IBAN, its subexpression 2, in the format "KTO ^"; other values stay
        Assert.True(B.SetPipedXBoostField("5", "1", "DE[0-9]{2}([0-9]{8})([0-9]{10})", "~2~KTO ^", "", "", M.CreditorIBAN, "", M.CreditorIBAN, Msg))
        Try
            Assert.Equal(1, B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False))
            Assert.Equal("KTO 0532013000", Rid.Regions(M.CreditorIBAN).ToField().Value.Text)
            Assert.False(Rid.Regions.ItemExists("ZZZZZZZTmpPipedSubRegRegion"))
            Dim Other = NewRid(M.CreditorId, "4714", M.CreditorIBAN, "AT611904300234573201")
            B.int_ExecuteBooster(Nothing, Other, M.CreditorId, False)
            Assert.Equal("AT611904300234573201", Other.Regions(M.CreditorIBAN).ToField().Value.Text)
        Finally
            B.DeleteXBoostFields(Msg)
        End Try
    End Sub

    <Fact>
    Public Sub APipedRuleOfSeveralPartsKeepsTheBarsOfItsInstructions()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4715", M.CreditorIBAN, "AT611904300234573201")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.CreditorIBAN))
        ' country and check digits of a German or Austrian IBAN, joined by "/": "|" in the expression and between the parts
        Assert.True(B.SetPipedXBoostField("5", "1", "(DE|AT)([0-9]{2})[0-9]+", "~1|@/|~2", "", "", M.CreditorIBAN, "", M.CreditorIBAN, Msg))
        Try
            Assert.Equal(1, B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False))
            Assert.Equal("AT/61", Rid.Regions(M.CreditorIBAN).ToField().Value.Text)
        Finally
            B.DeleteXBoostFields(Msg)
        End Try
    End Sub

    <Fact>
    Public Sub APipedRulePadsAPartToItsFillLength()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4717", M.CreditorIBAN, "DE89370400440532013000")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.CreditorIBAN))
        ' the bank code, subexpression 1, filled with "0" to 10 characters; then "/" and the account number in the format "KTO ^", filled to 4
        Assert.True(B.SetPipedXBoostField("5", "1", "DE[0-9]{2}([0-9]{8})([0-9]{10})", "~1(10,0)|@/|~2~KTO ^(4,0)", "", "", M.CreditorIBAN, "", M.CreditorIBAN, Msg))
        Try
            Assert.Equal(1, B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False))
            Assert.Equal("0037040044/KTO 0532013000", Rid.Regions(M.CreditorIBAN).ToField().Value.Text)
        Finally
            B.DeleteXBoostFields(Msg)
        End Try
    End Sub

    <Fact>
    Public Sub APipedRuleWithABadExpressionLogsWhyItFailed()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "4716", M.CreditorIBAN, "DE89370400440532013000")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.CreditorIBAN))
        ' a group left open: the CAT library refuses the expression, and the log says so
        Assert.True(B.SetPipedXBoostField("5", "1", "DE[0-9]{2}([0-9]{8}", "~1", "", "", M.CreditorIBAN, "", M.CreditorIBAN, Msg))
        Try
            B.int_ExecuteBooster(Nothing, Rid, M.CreditorId, False)
            Dim Log = String.Concat(IO.Directory.GetFiles(IO.Path.Combine(Host.Root, "Log"), "*.log").Select(Function(f) IO.File.ReadAllText(f)))
            Assert.Matches("could not be transformed with DE\[0-9\]\{2\}\(\[0-9\]\{8\}\. Error was :gCatInterp Error: \S", Log)
        Finally
            B.DeleteXBoostFields(Msg)
        End Try
    End Sub

    <Fact>
    Public Sub SPCoresSearchHandsBackTheTextItsExpressionFinds()
        BehindTheCheck.App()
        Dim Core = AccPayGlobals.gSPCore
        Dim Found As String = ""
        ' braces and a backslash before the IBAN: SPCore escapes them for the CAT library, the positions stay those of the text
        Dim Text As String = "Konto {alt} C:\bank IBAN: DE89370400440532013000 fällig"
        Assert.True(Core.SearchRegExp2("DE[0-9]{2}([0-9]{8})[0-9]{10}", Text, Found, True, "-", False))
        Assert.Equal("DE89370400440532013000", Found)
        Assert.False(Core.SearchRegExp2("de[0-9]{20}", Text, Found, True, "-", True))
        Assert.Equal("-", Found)
    End Sub

    <Fact>
    Public Sub RulesNeedAKnownCreditor()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.CreditorId, "", M.InvoiceNumber, "2024-17")
        Dim Msg As String = ""
        B.GetClearingFieldInformation(Rid, Rid.Regions(M.InvoiceNumber))
        Assert.False(B.SetPipedXBoostField("0", "1", "", "", "", "", M.InvoiceNumber, "", M.InvoiceNumber, Msg))
        Assert.Equal("Bitte zuerst Lieferant bestimmen!", Msg)
    End Sub

    <Fact>
    Public Sub AFormulaRunsFromLeftToRightOverFieldsAndDecimalCommas()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim M = AccPayGlobals.gFieldMapping
        Dim Rid = NewRid(M.NetAmount1, "100.00", "Mehrwertsteuer1", "19.00")
        Dim Value As Double
        Dim Msg As String = ""
        ' the gross amount less a discount and a fee; the net amount shared out twice
        Assert.True(B.Calculate(Rid, "119-10-4", Value, Msg))
        Assert.Equal(105.0, Value)
        Assert.True(B.Calculate(Rid, "100/4/5", Value, Msg))
        Assert.Equal(5.0, Value)
        ' a decimal comma inside brackets
        Assert.True(B.Calculate(Rid, "(12,5)*2", Value, Msg))
        Assert.Equal(25.0, Value)
        ' the gross amount of two fields, one named as in the German field mapping, with the modulo sign "M" in its name
        Assert.True(B.Calculate(Rid, "@" & M.NetAmount1 & "@+@Mehrwertsteuer1@", Value, Msg))
        Assert.Equal(119.0, Value)
    End Sub

    <Fact>
    Public Sub APeekedPieceInsideAnExcludedRegionIsDropped()
        BehindTheCheck.App()
        Dim Rid = DXBooster.ObjectFactory.CreateRID()
        ' the peek found one piece of text, and it lies inside a field of the row
        Dim Peeked = Rid.Regions.Create("Peeked", Zendelor.AddIn.DRID.ERegionType.riField).ToField()
        Dim Piece = Peeked.Alternatives.Create(-1)
        Piece.Text = "4711"
        Piece.BoundingBox.SetCoordinates(100, 200, 180, 220)
        Dim Excluded = Rid.Regions.Create("NegativList", Zendelor.AddIn.DRID.ERegionType.riField).ToField()
        Excluded.Alternatives.Create(-1).BoundingBox.SetCoordinates(90, 195, 200, 225)
        FilterRegions(Peeked, Zendelor.AddIn.DCID.ERegionType.EField, " ", False, True, Excluded)
        Assert.Equal(0, Peeked.Alternatives.Count)
    End Sub

    <Fact>
    Public Sub APeekedSinglePieceInConnectedModeGetsItsOwnBox()
        BehindTheCheck.App()
        Dim Rid = DXBooster.ObjectFactory.CreateRID()
        ' the peek over a wide window found one piece of text
        Dim Peeked = Rid.Regions.Create("Peeked", Zendelor.AddIn.DRID.ERegionType.riField).ToField()
        Peeked.BoundingBox.SetCoordinates(0, 150, 1000, 250)
        Dim Piece = Peeked.Alternatives.Create(-1)
        Piece.Text = "4711"
        Piece.BoundingBox.SetCoordinates(100, 200, 180, 220)
        FilterRegions(Peeked, Zendelor.AddIn.DCID.ERegionType.EField, " ", True, False)
        Assert.Equal({100, 200, 180, 220}, {Peeked.BoundingBox.Left, Peeked.BoundingBox.Top, Peeked.BoundingBox.Right, Peeked.BoundingBox.Bottom})
        Assert.Equal("4711", Peeked.Value.Text)
    End Sub

    <Fact>
    Public Sub ASinglePieceThatTheCorePeekFindsInConnectedModeGetsItsOwnBox()
        Dim App = BehindTheCheck.App()
        Dim Rid = DXBooster.ObjectFactory.CreateRID()
        ' the peek over a wide window found one piece of text
        Dim Peeked = Rid.Regions.Create("Peeked", Zendelor.AddIn.DRID.ERegionType.riField).ToField()
        Peeked.BoundingBox.SetCoordinates(0, 150, 1000, 250)
        Dim Piece = Peeked.Alternatives.Create(-1)
        Piece.Text = "4711"
        Piece.BoundingBox.SetCoordinates(100, 200, 180, 220)
        SPCore.modPeek.FilterRegions(App, DXBooster.ObjectFactory, Peeked, Zendelor.AddIn.DCID.ERegionType.EField, " ", True, False)
        Assert.Equal({100, 200, 180, 220}, {Peeked.BoundingBox.Left, Peeked.BoundingBox.Top, Peeked.BoundingBox.Right, Peeked.BoundingBox.Bottom})
        Assert.Equal("4711", Peeked.Value.Text)
    End Sub

End Class
