Imports BRAROZO.X4D.SPAP

''' <summary>Completion of the extraction: invoices and doc splitter sheets.</summary>
Public Class DocumentCompletionTests

    <Fact>
    Public Sub InvoiceCompletionIsRefusedAtItsLicenceCheckAndLeavesTheResult()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Doc = App.CreateSuperDoc().CreateChild().CreateChild()
        Dim Rid = NewRid(M.InvoiceNumber, "2024-17", M.Currency1, "")
        ' The handler throws at its licence check.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() New DocumentHandler().OnComplete_Invoice(Doc, Rid, AccPayGlobals.Globals.SPAP))
        Assert.Equal("No license Context_AccPay found", ex.Message)
        ' The currency field is still empty afterwards, so nothing is written to the result before
        ' the check refuses.
        Assert.Equal("", Rid.Regions(M.Currency1).ToField().Value.Text)
    End Sub

    <Fact>
    Public Sub InvoiceCompletionTakesTheScanDateFromTheFirstSheet()
        ' a step of the completion behind its licence check: the scan date, when the batch names none
        Dim App = BehindTheCheck.App()
        Dim Doc = App.CreateSuperDoc().CreateChild().CreateChild()
        ' The first sheet under the document carries the birth date that becomes the scan date.
        Doc.CreateChild().UserProperty("BirthDate") = New Date(2024, 3, 15)
        Dim Rid = NewRid(AccPayGlobals.gFieldMapping.ScanDate, "")
        Call New DocumentHandler().SetScanDate(Doc, Rid)
        ' The expected text comes from the same DateFromVariant conversion, so the comparison does
        ' not depend on how dates are formatted.
        Assert.Equal(App.Utilities.DateFromVariant(New Date(2024, 3, 15)), Rid.Regions(AccPayGlobals.gFieldMapping.ScanDate).ToField().Value.Text)
    End Sub

    <Fact>
    Public Sub DocSplitterCompletionClearsTheBarcodeBox()
        BehindTheCheck.App()
        Dim Rid = NewRid(AccPayGlobals.gFieldMapping.Barcode, "4711")
        Dim Box = Rid.Regions(AccPayGlobals.gFieldMapping.Barcode).ToField().Value.BoundingBox
        Box.Left = 10 : Box.Top = 2900 : Box.Right = 600 : Box.Bottom = 3100
        ' A document of Nothing is enough here.
        Call New DocumentHandler().OnComplete_DocSplitter(Nothing, Rid)
        ' The barcode's box ends up as 0, 0, 0, 1 whatever its coordinates were, while the text
        ' 4711 is kept, as the next line asserts.
        Assert.Equal({0, 0, 0, 1}, {Box.Left, Box.Top, Box.Right, Box.Bottom})
        Assert.Equal("4711", Rid.Regions(AccPayGlobals.gFieldMapping.Barcode).ToField().Value.Text)
    End Sub

End Class
