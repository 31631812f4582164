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
        ' With the SAP reshaping off, the invoice fields are created in the output under their
        ' mapped names and carry their values over.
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
        ' A field the output already holds is filled in place, so its empty value gives way to the
        ' invoice's.
        Assert.True(New DocumentHandler().OnExport_Invoices(Nothing, ResultIn, ResultOut))
        Assert.Equal("4712", ResultOut.Regions(M.CreditorId).ToField().Value.Text)
    End Sub

    <Fact>
    Public Sub TheSapFormLocksADocumentWithoutLockIndicatorAndWritesItsDateAsYyyymmdd()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        ' the invoice's result with every field the mapping names, but no lock indicator, and its date
        Dim Names As New List(Of String)
        ' Every readable, non-indexed string property of the field mapping holds a field name.
        ' Collecting them gives the result every field the export may look up. The lock indicator
        ' is left out, and the table is created as a table region below.
        For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
            Dim Name = CStr(P.GetValue(M))
            If Name <> M.LockIndicator AndAlso Name <> M.TableOfPositionData Then Names.AddRange({Name, If(Name = M.DocumentDate, "2024-03-17", "")})
        Next
        Dim ResultIn = NewRid(Names.ToArray())
        ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
        Dim ResultOut = NewRid()
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild()
        ' The job is loaded under the Server role so that the package's core application is the
        ' controller that holds it. CommitJob in Finally hands the package back the process's
        ' controller.
        Dim Job = Host.LoadJob("Server", Top)
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True
        Try
            ' The document passed in is the grandchild of the loaded batch, the level
            ' Top.CreateChild().CreateChild() built.
            Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
            ' Without a lock indicator field, the SAP form writes W as the lock. The ISO date
            ' 2024-03-17 comes out as 20240317.
            Assert.Equal("W", ResultOut.Regions("DOCLOCK").ToField().Value.Text)
            Assert.Equal("20240317", ResultOut.Regions("INVOICEDATE").ToField().Value.Text)
            ' a date that is no date is exported empty, and the export goes on
            ResultIn.Regions(M.DocumentDate).ToField().Value.Text = "2024-02-30"
            ' A fresh output keeps the date from the first export from surviving into this check.
            ResultOut = NewRid()
            Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
            ' 30 February does not exist, so the date is written empty. The export still returns
            ' True.
            Assert.Equal("", ResultOut.Regions("INVOICEDATE").ToField().Value.Text)
        Finally
            ' The flag and the job are shared, so both are reset even when an assert fails.
            AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub TheSapFormWritesADayFirstDateAsYyyymmdd()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True
        Try
            ' day first as the package's fields hold it: a day above 12 and one of at most 12
            For Each D In {"30.11.2026", "01.02.2026"}
                ' the invoice's result with every field the mapping names, and its date
                Dim Names As New List(Of String)
                For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                    Dim Name = CStr(P.GetValue(M))
                    ' This time the lock indicator field is kept, with an empty value.
                    If Name <> M.TableOfPositionData Then Names.AddRange({Name, If(Name = M.DocumentDate, D, "")})
                Next
                Dim ResultIn = NewRid(Names.ToArray())
                ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
                Dim ResultOut = NewRid()
                Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
                ' The expected text is cut from dd.mm.yyyy: 30.11.2026 gives 20261130 and
                ' 01.02.2026 gives 20260201. The second date could be misread as month-first, and
                ' the first could not.
                Assert.Equal(D.Substring(6) & D.Substring(3, 2) & D.Substring(0, 2), ResultOut.Regions("INVOICEDATE").ToField().Value.Text)
            Next
        Finally
            AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub TheSapFormGoesOnWithoutTheArchiveIdFieldMapped()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        ' The archive id mapping is saved so that Finally can restore it for the other tests.
        Dim Was = M.ArchivId
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True
        Try
            ' the project maps no archive id field and does not export disabled fields
            M.ArchivId = ""
            Dim Names As New List(Of String)
            For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                Dim Name = CStr(P.GetValue(M))
                ' Here the lock indicator is N, and every other field is empty.
                If Name <> M.TableOfPositionData Then Names.AddRange({Name, If(Name = M.LockIndicator, "N", "")})
            Next
            Dim ResultIn = NewRid(Names.ToArray())
            ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
            Dim ResultOut = NewRid()
            Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
            ' With no archive id mapped, no ARCHIVID field is written, and the export does not
            ' fail.
            Assert.False(ResultOut.Regions.ItemExists("ARCHIVID"))
            ' A lock indicator of N comes out as F.
            Assert.Equal("F", ResultOut.Regions("DOCLOCK").ToField().Value.Text)
        Finally
            M.ArchivId = Was
            AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub TheSapFormGoesOnWithAnEmptyBirthDate()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        ' a batch whose birth date property is empty
        Dim Top = App.CreateSuperDoc()
        ' The batch's birth date is set but empty.
        Top.UserProperty("BirthDate") = ""
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True
        Try
            ' The empty birth date survives loading the job, so the export really sees an empty
            ' value.
            Assert.Equal("", CStr(Job.CurrentJob.SuperDoc.UserProperty("BirthDate")))
            Dim Names As New List(Of String)
            For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                Dim Name = CStr(P.GetValue(M))
                If Name <> M.TableOfPositionData Then Names.AddRange({Name, ""})
            Next
            Dim ResultIn = NewRid(Names.ToArray())
            ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
            Dim ResultOut = NewRid()
            Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
            ' A document id is still produced when the birth date is empty.
            Assert.NotEqual("", ResultOut.Regions(M.DocId).ToField().Value.Text)
        Finally
            AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub TheSapFormWritesAnAmountWithoutDecimalsWithTwo()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True
        Try
            ' the invoice's result with every field the mapping names, and a gross amount without decimals
            Dim Names As New List(Of String)
            For Each P In GetType(CFieldMapping_AccPay).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                Dim Name = CStr(P.GetValue(M))
                ' The gross amount is the only field given a value, a whole number without
                ' decimals.
                If Name <> M.TableOfPositionData Then Names.AddRange({Name, If(Name = M.GrossAmount, "120", "")})
            Next
            Dim ResultIn = NewRid(Names.ToArray())
            ResultIn.Regions.Create(M.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.riTable)
            Dim ResultOut = NewRid()
            Assert.True(New DocumentHandler().OnExport_Invoices(Job.CurrentJob.SuperDoc.Children(0).Children(0), ResultIn, ResultOut))
            ' The SAP form writes 120 with two decimals and a point separator, as 120.00.
            Assert.Equal("120.00", ResultOut.Regions("GROSSAMOUNT").ToField().Value.Text)
        Finally
            AccPayGlobals.Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = False
            Host.CommitJob(Job)
        End Try
    End Sub

End Class
