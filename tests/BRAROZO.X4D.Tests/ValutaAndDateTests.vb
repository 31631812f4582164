Imports System.Reflection
Imports BRAROZO.X4D.SPAP

''' <summary>XValuta's collected errors, and the date forms that the invoice-date check and the SAP form read.</summary>
Public Class ValutaAndDateTests

    <Fact>
    Public Sub XValutaCollectsTheErrorOfABadRuleOnce()
        BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim V = AccPayGlobals.Globals.SPAP.XValuta
        ' a project with payment terms (this one has none enabled)
        M.PaymentTarget1Percent = "Valuta1Prozent" : M.PaymentTarget1Days = "Valuta1Tage" : M.PaymentTarget2Percent = "Valuta2Prozent"
        Try
            Dim Rid = NewRid(M.PaymentTarget1Percent, "", M.PaymentTarget1Days, "", M.PaymentTarget2Percent, "")
            ' the targets of a payment term as FindValuta hands them to the transfer of the text it matched
            GetType(BRAROZO.ALRITO.SPAP.CValuta).GetField("m_Result", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(V, Rid)
            Dim Transfer = Sub(RegExp As String, Rules As String) GetType(BRAROZO.ALRITO.SPAP.CValuta).GetMethod("TransferValues", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(V, New Object() {"2%14Tage", RegExp, Rules, Rid.Regions(M.PaymentTarget1Percent).ToField(), 0})
            V.ResetError()
            ' a wrong rule before good ones: its error stays, and the good ones fill their targets
            Transfer("([0-9])%([0-9]+)Tage", "V1Px|V1P~1|V1T~2")
            Assert.True(V.Errors())
            Assert.Equal("XValuta:TransferValues-V1Px is incorrect | ([0-9])%([0-9]+)Tage", V.GetErrors)
            Assert.Equal("14", Rid.Regions(M.PaymentTarget1Days).ToField().Value.Text)
            ' a rule on an expression the CAT library refuses: its error once, after the wrong rule's
            Transfer("([0-9]%([0-9]+)Tage", "V1Px|V2P~1")
            Dim Errors = V.GetErrors.Split({ControlChars.NewLine}, StringSplitOptions.None)
            Assert.Equal(2, Errors.Length)
            Assert.Equal("XValuta:TransferValues-V1Px is incorrect | ([0-9]%([0-9]+)Tage", Errors(0))
            Assert.Matches("^gCatInterp Error: \S.* re=XBooster RegExp=\(\[0-9\]%\(\[0-9\]\+\)Tage$", Errors(1))
        Finally
            M.PaymentTarget1Percent = "" : M.PaymentTarget1Days = "" : M.PaymentTarget2Percent = ""
        End Try
    End Sub

    <Fact>
    Public Sub TheInvoiceDateCheckAndTheSapFormReadAOneDigitDayFirstDateAlike()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Config = AccPayGlobals.Globals.SPAP.Config
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        Dim Tolerance = Config.gl_ErlaubteRechnungsdatumAbweichung
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        Try
            For Each C In {"de-DE", "en-US"}
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(C)
                ' the invoice's result with every field the mapping names, its date 1 February 2026
                Dim Names As New List(Of String)
                For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                    Dim Name = CStr(P.GetValue(M))
                    If Name <> M.TableOfPositionData Then Names.AddRange({Name, If(Name = M.DocumentDate, "1.2.2026", "")})
                Next
                Dim ResultIn = NewRid(Names.ToArray())
                ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
                ' no day of tolerance: the check's message counts the days from 1 February 2026
                Config.gl_ErlaubteRechnungsdatumAbweichung = 0
                Dim Fld = ResultIn.Regions(M.DocumentDate).ToField()
                Assert.False(New RegionHandler().OnValidate_InvoiceDate(ResultIn, Fld))
                Assert.Contains("(" & Math.Abs(DateDiff("d", Now, New Date(2026, 2, 1))) & " Tage)", Fld.ErrorDescription & Fld.ConstraintMessage)
                Config.gl_ExportFuerSAPUploadUmformatieren = True
                Dim ResultOut = NewRid()
                Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
                Assert.Equal("20260201", ResultOut.Regions("INVOICEDATE").ToField().Value.Text)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
            Config.gl_ErlaubteRechnungsdatumAbweichung = Tolerance
            Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub ABoxAboveTheAnchorThatSpansItJoinsTheAnchorsGroup()
        Dim V As New BRAROZO.ALRITO.SPAP.CValuta()
        Dim Near = Function(Name As String, A As BRAROZO.ALRITO.SPAP.CDic3Item, B As BRAROZO.ALRITO.SPAP.CDic3Item) CBool(GetType(BRAROZO.ALRITO.SPAP.CValuta).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(V, New Object() {A, B, 24}))
        Dim Anchor As New BRAROZO.ALRITO.SPAP.CDic3Item() With {.Left = 100, .Right = 150, .Top = 100, .Bottom = 112}
        ' wider than the anchor on both sides, 5 px above it, and on the anchor's own line
        Assert.True(Near("IsInYDistance", Anchor, New BRAROZO.ALRITO.SPAP.CDic3Item() With {.Left = 50, .Right = 200, .Top = 80, .Bottom = 95}))
        Assert.True(Near("IsInXDistance", Anchor, New BRAROZO.ALRITO.SPAP.CDic3Item() With {.Left = 50, .Right = 200, .Top = 100, .Bottom = 112}))
        ' a narrower box above it joins as before; a spanning box too far above stays out
        Assert.True(Near("IsInYDistance", Anchor, New BRAROZO.ALRITO.SPAP.CDic3Item() With {.Left = 120, .Right = 130, .Top = 80, .Bottom = 95}))
        Assert.False(Near("IsInYDistance", Anchor, New BRAROZO.ALRITO.SPAP.CDic3Item() With {.Left = 50, .Right = 200, .Top = 40, .Bottom = 60}))
    End Sub

    <Fact>
    Public Sub AYearMonthDayPaymentDateIsStoredAsThatDate()
        Dim Iso = ""
        For Each D In {"2024.02.01", "2024/2/1", "2024,02,01"}
            Assert.True(New BRAROZO.ALRITO.SPAP.CValuta().String_MakeIDate(D, True, Iso))
            Assert.Equal("2024-02-01", Iso)
        Next
    End Sub

    <Fact>
    Public Sub ADayMonthYearPaymentDateWithDashesIsStoredAsThatDate()
        Dim Iso = ""
        For Each D In {"01-02-2024", "1-2-24", "2024-02-01"}
            Assert.True(New BRAROZO.ALRITO.SPAP.CValuta().String_MakeIDate(D, True, Iso))
            Assert.Equal("2024-02-01", Iso)
        Next
    End Sub

    <Fact>
    Public Sub ASlashDateWithAZeroOnBothSidesOfASlashKeepsItsSlashes()
        BehindTheCheck.App()
        Dim Clean = Function(T As String) CStr(GetType(BRAROZO.ALRITO.SPAP.CValuta).GetMethod("PreFormatFunc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New BRAROZO.ALRITO.SPAP.CValuta(), New Object() {T}))
        Assert.Equal("10/05/2024", Clean("10/05/2024"))
        Assert.Equal("2024/10/05", Clean("2024/10/05"))
        ' a percent sign read as "0/0" is still one
        Assert.Equal("2%14Tage/3%7Tage", Clean("2 0/0 14 Tage/3 0/0 7 Tage"))
    End Sub

End Class
