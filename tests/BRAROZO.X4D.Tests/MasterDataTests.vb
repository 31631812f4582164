Imports System.IO
Imports BRAROZO.X4D.SPAP

''' <summary>The XBooster's master-data matches on the creditor table, as the creditor and order checks use them.</summary>
Public Class MasterDataTests

    ''' <summary>
    ''' Shared by the tests of this class, so the creditor file is written and loaded on the first
    ''' call only and then reused.
    ''' </summary>
    Private Shared m_Db As Zendelor.AddIn.DCAT.Database

    ''' <summary>A creditor table with ids stored with and without leading zeros.</summary>
    Private Shared Function Creditors() As Zendelor.AddIn.DCAT.Database
        If m_Db Is Nothing Then
            Dim File As String = Path.Combine(Host.Root, "creditors.xml")
            ' Rows count from 0: 0004711 is row 0, 4712 is row 1, and 94711 is row 2. The last row
            ' ends in 4711 but carries company code 2000.
            IO.File.WriteAllText(File, "<Database><Table Name=""CREDITOR"">" &
                "<Row><Col Name=""ID"">0004711</Col><Col Name=""COMPANYCODE"">1000</Col></Row>" &
                "<Row><Col Name=""ID"">4712</Col><Col Name=""COMPANYCODE"">1000</Col></Row>" &
                "<Row><Col Name=""ID"">94711</Col><Col Name=""COMPANYCODE"">2000</Col></Row></Table></Database>")
            m_Db = DXBooster.ObjectFactory.CreateNewDatabase()
            m_Db.Init(File)
        End If
        Return m_Db
    End Function

    <Fact>
    Public Sub CreditorIdsMatchWithOrWithoutTheirLeadingZeros()
        BehindTheCheck.App()
        AccPayGlobals.gCatDB = Creditors()
        Dim B = AccPayGlobals.gBooster
        ' Ignoring leading zeros, both 4711 and 04711 find only row 0 (0004711); 94711 stays out,
        ' because its leading 9 is not a zero.
        Assert.Equal(New Integer() {0}, B.FullMatchIgnoreLeadingZeros("CREDITOR", "ID", "4711"))
        Assert.Equal(New Integer() {0}, B.FullMatchIgnoreLeadingZeros("CREDITOR", "ID", "04711"))
        ' Matching with leading zeros compares the ids as stored, so 4711 finds nothing and only
        ' the full 0004711 finds row 0.
        Assert.Empty(B.FullMatchWithLeadingZeros("CREDITOR", "ID", "4711"))
        Assert.Equal(New Integer() {0}, B.FullMatchWithLeadingZeros("CREDITOR", "ID", "0004711"))
    End Sub

    <Fact>
    Public Sub ACreditorAndCompanyCodeMustStandInOneRow()
        BehindTheCheck.App()
        AccPayGlobals.gCatDB = Creditors()
        Dim M = AccPayGlobals.gFieldMapping
        Dim B = AccPayGlobals.gBooster
        ' The pair matches only when a single row holds both values. 4711 with 1000 is row 0, but
        ' 4711 with 2000 stands in no row, since 2000 belongs to 94711.
        Assert.True(B.IsPairOfRegionsMatchedViaTableMatch(NewRid(M.CreditorId, "4711", M.CompanyCode, "1000"), M.CreditorId, M.CompanyCode, "CREDITOR", "ID", "COMPANYCODE"))
        Assert.False(B.IsPairOfRegionsMatchedViaTableMatch(NewRid(M.CreditorId, "4711", M.CompanyCode, "2000"), M.CreditorId, M.CompanyCode, "CREDITOR", "ID", "COMPANYCODE"))
    End Sub

    <Fact>
    Public Sub ACreditorWhoseCompanyCodeStandsInNoneOfItsRowsIsNotFound()
        BehindTheCheck.App()
        ' The table and column names come from the database mapping, so the file carries exactly
        ' the names that the creditor lookup reads.
        Dim D = AccPayGlobals.gDatabaseMapping.CreditorData
        Dim File As String = Path.Combine(Host.Root, "creditors-of-two-company-codes.xml")
        IO.File.WriteAllText(File, "<Database><Table Name=""" & D.Name & """>" &
            "<Row><Col Name=""" & D.ColumnId & """>4711</Col><Col Name=""" & D.ColumnCompanyCode & """>1000</Col></Row>" &
            "<Row><Col Name=""" & D.ColumnId & """>4711</Col><Col Name=""" & D.ColumnCompanyCode & """>2000</Col></Row></Table></Database>")
        Dim Db = DXBooster.ObjectFactory.CreateNewDatabase()
        Db.Init(File)
        AccPayGlobals.gCatDB = Db
        Dim M = AccPayGlobals.gFieldMapping
        Dim Cfg = AccPayGlobals.Globals.SPAP.Config
        ' Both switches live in the shared Config, so they are saved here and restored in Finally.
        Dim Was = {Cfg.gl_FilterOnCompanyCode, Cfg.gl_Databaseless}
        Try
            Cfg.gl_FilterOnCompanyCode = True
            Cfg.gl_Databaseless = False
            ' With the company-code filter on, creditor 4711 stands in rows 0 and 1. Company code
            ' 2000 resolves to row 1, and code 3000, found in neither row, gives -1.
            Assert.Equal(1, Utils.Creditor.LookupCreditorRowId(NewRid(M.CreditorId, "4711", M.CompanyCode, "2000"), AccPayGlobals.gBooster))
            Assert.Equal(-1, Utils.Creditor.LookupCreditorRowId(NewRid(M.CreditorId, "4711", M.CompanyCode, "3000"), AccPayGlobals.gBooster))
        Finally
            Cfg.gl_FilterOnCompanyCode = Was(0)
            Cfg.gl_Databaseless = Was(1)
        End Try
    End Sub

End Class
