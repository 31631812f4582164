' Finds and fills the position-data table region of a result. GetInitializedTableFinder builds a
' table finder and picks a tax or no-tax search configuration. ExecuteTableSearch and CheckRule
' then run the finder. Before each run, PrepareTable may overwrite the creditor country field with
' a country taken from the tax rates table, and the caller writes the earlier text back
' afterwards. Whether each search configuration exists is cached by name in a shared dictionary,
' so the configuration graph is only read once per name.
Imports DVSTAProxyLib
Imports Microsoft.VisualBasic
Imports System.Linq.Enumerable
Imports Zendelor.DCore.Interop
Imports Zendelor.DRID.Interop

Namespace SPAP.Utils

    Friend Class Table

        'configuration names
        Public Const csTaxConfig As String = "TaxConfig"
        Public Const csNoTaxConfig As String = "NoTaxConfig"
        Public Const csDiscountAmount As String = "DiscountAmount"
        Public Const csDiscountExtraCharge As String = "DiscountExtraCharge"
        Public Const csDiscount As String = "Discount"
        Public Const csExtraCharge As String = "ExtraCharge"
        Public Const csSimple As String = "Simple"
        'search configuration exists dictionary
        Friend Shared TableConfigExistsDict As New Dictionary(Of String, Boolean)

        'get initialized TABELfinder
        Public Shared Function GetInitializedTableFinder(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID) As Zendelor.AddIn.DContext.TableFinder
            Dim tabFinder As Zendelor.AddIn.DContext.TableFinder = DXBooster.ObjectFactory.CreateTableFinder(gFieldMapping.TableOfPositionData, SuperDoc, Result)

            'search config
            If SearchConfigExists(csTaxConfig) AndAlso SearchConfigExists(csNoTaxConfig) Then
                If Globals.SPAP.Config.EnabledFields.GroupPosTax.IsEnabled Then
                    tabFinder.SearchConfiguration = csTaxConfig
                Else
                    tabFinder.SearchConfiguration = csNoTaxConfig
                End If
            End If

            Return tabFinder
        End Function

        Public Shared Sub ExecuteTableSearch(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
            ' Exits early when gSPCore reports the region as designed, or when the region is not
            ' in the result. In both cases Globals.SPAP.TableFinder is left untouched.
            If gSPCore.IsRegionDesigned(gFieldMapping.TableOfPositionData, Result) Then Exit Sub

            'check if region is avalilable in RID
            If Not Result.Regions.ItemExists(gFieldMapping.TableOfPositionData) Then Exit Sub

            ' The finder is stored globally even when the table already has rows. The search
            ' itself only runs on an empty table, so rows already present are kept as they are.
            Globals.SPAP.TableFinder = GetInitializedTableFinder(SuperDoc, Result)

            If Result.Regions(gFieldMapping.TableOfPositionData).ToTable.Rows.Count = 0 Then
                ExecuteTableSearch(Globals.SPAP.TableFinder, Result)
            End If
        End Sub

        Public Shared Sub ExecuteTableSearch(ByVal TabFinder As Zendelor.AddIn.DContext.TableFinder, ByVal Result As Zendelor.AddIn.DRID.RID)
            ' Set before the search runs. The value is the quantity field name followed by
            ' ":Quantity".
            gContextEngine.SpecialProperty("ForceType4TableSearch") = gFieldMapping.PosQuantity & ":Quantity"
            ' Captured before PrepareTable can overwrite the field, so the text can be restored
            ' after the search.
            Dim CreditorCountry As String = Result.GetFieldValue(gFieldMapping.CreditorCountry)

            Dim TabFinderPrepared As Boolean = PrepareTable(TabFinder, Result)

            ' Order matters: search first, then drop invalid lines, then drop overlapping lines,
            ' and only then copy the surviving rows into the result.
            TabFinder.DoSearch()
            TabFinder.RemoveInvalidLinesFromTable()
            TabFinder.RemoveOverlappingLinesFromTable(0, "")
            TabFinder.AddRowsToTarget()

            'restore
            If TabFinderPrepared Then
                ' Puts the original text back, so the substituted country only affects the search
                ' and not the stored result.
                Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = CreditorCountry
            End If
        End Sub

        Public Shared Function CheckRule(ByVal TabFinder As Zendelor.AddIn.DContext.TableFinder, ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Row As Zendelor.AddIn.DRID.Row) As String
            Dim CreditorCountry As String = Result.GetFieldValue(gFieldMapping.CreditorCountry)

            Dim TabFinderPrepared As Boolean = PrepareTable(TabFinder, Result)

            ' Same prepare, run and restore pattern as ExecuteTableSearch, applied to a single
            ' row.
            Dim CheckRuleResult = TabFinder.CheckRule(Row)

            'restore
            If TabFinderPrepared Then
                Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = CreditorCountry
            End If

            Return CheckRuleResult
        End Function

        ''' <summary>
        ''' Returns True whenever it may have changed the creditor country field. Outside the US it
        ''' returns False only when the field already holds a country found in the rates table. For
        ''' example, a field holding "XX" that is not in the table is cleared. If supplier master
        ''' data then yields "DE" and "DE" is in the table, the field becomes "DE" and the result is
        ''' True.
        ''' </summary>
        Private Shared Function PrepareTable(ByVal tabFinder As Zendelor.AddIn.DContext.TableFinder, ByVal Result As Zendelor.AddIn.DRID.RID) As Boolean
            Dim TabFinderPrepared As Boolean = False
            'for US system the creditor country depends on the company code
            Dim CreditorCountry As String
            ' ToUpper makes the check case-insensitive, so a configured "us" also takes the US
            ' branch.
            If Globals.SPAP.Config.gl_Default_Country.ToUpper <> "US" Then
                'for all other systems the creditor country has to be determined from supplier or batch default

                CreditorCountry = Result.GetFieldValue(gFieldMapping.CreditorCountry)
                ' The field is cleared at once, so the fallbacks below start from an empty value.
                If CreditorCountry <> String.Empty AndAlso Not IsCountryInTaxRatesTable(CreditorCountry) Then
                    'country not in rates table
                    CreditorCountry = String.Empty
                    Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = String.Empty
                    TabFinderPrepared = True
                End If

                ' This covers both an originally empty field and one just cleared above.
                If CreditorCountry = String.Empty Then
                    Dim CreditorID As String = Result.GetFieldValue(gFieldMapping.CreditorId)
                    Dim CompanyCode As String = Result.GetFieldValue(gFieldMapping.CompanyCode)
                    'first try to get creditor country from supplier master data
                    CreditorCountry = Document.GetCreditorCountry(CreditorID, CompanyCode)
                    If CreditorCountry <> String.Empty Then
                        If IsCountryInTaxRatesTable(CreditorCountry) Then
                            Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = CreditorCountry
                        Else
                            'country not in rates table -> try batch default
                            CreditorCountry = String.Empty
                        End If
                    End If

                    ' The batch default is only tried when the supplier lookup gave nothing usable
                    ' and a batch default is configured.
                    If CreditorCountry = String.Empty AndAlso Globals.SPAP.Config.gl_Batch_Default_Country <> String.Empty Then
                        'there is no creditor country in vendor master data, check batch default
                        CreditorCountry = Globals.SPAP.Config.gl_Batch_Default_Country
                        If IsCountryInTaxRatesTable(CreditorCountry) Then
                            Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = Globals.SPAP.Config.gl_Batch_Default_Country
                        Else
                            'country not in rates table -> use ini file default
                            CreditorCountry = String.Empty
                        End If
                    End If

                    ' The last resort, gl_Default_Country, is written without checking it against
                    ' the rates table.
                    If CreditorCountry = String.Empty Then
                        'if still no country found -we use ini file default
                        Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = Globals.SPAP.Config.gl_Default_Country
                    End If

                    TabFinderPrepared = True
                End If
            Else
                'for US the creditor country depends on the company code
                Dim CompanyCode As String = Result.GetFieldValue(gFieldMapping.CompanyCode)
                Dim SetDefaultCountry As Boolean = True
                ' The company code value itself is looked up as a country code in the rates table.
                If CompanyCode <> String.Empty AndAlso IsCountryInTaxRatesTable(CompanyCode) Then
                    Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = CompanyCode
                    SetDefaultCountry = False
                End If

                'for US system: if the company code is no suitable creditor country -> we use US default
                If SetDefaultCountry Then
                    Result.Regions.Item(gFieldMapping.CreditorCountry).ToField.Value.Text = "US"
                End If
                ' The US branch always reports the field as changed, because it always writes a
                ' value.
                TabFinderPrepared = True
            End If

            Return TabFinderPrepared
        End Function

        ''' <summary>
        ''' Returns True only when the tax table exists in the master data layout and FullMatch
        ''' returns exactly one hit. A missing table, zero hits or several hits all give False.
        ''' </summary>
        Private Shared Function IsCountryInTaxRatesTable(ByVal Country As String) As Boolean
            Dim Hits As Integer() = Nothing
            Dim _tableName As String = gDatabaseMapping.TaxData.Name
            If App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(_tableName) Then
                Hits = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, Country, 3, 1)
            End If
            If Not (Hits Is Nothing) AndAlso Hits.Length = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Suffix match is case-sensitive, so "PosBadQuantity" matches but "Posbadquantity" does
        ''' not.
        ''' </summary>
        Public Shared Function IsTableBadRule(ByVal ruleName As String) As Boolean
            Return ruleName.EndsWith("BadDiscount") OrElse ruleName.EndsWith("BadExtraChargeTax") OrElse ruleName.EndsWith("BadExtraChargeTotal") OrElse ruleName.EndsWith("BadQuantity") OrElse ruleName.EndsWith("BadSinglePrice")
        End Function

        ''' <summary>
        ''' Both found and not-found outcomes are cached. A configuration added to the graph later
        ''' will not be seen once its name has been cached as False.
        ''' </summary>
        Public Shared Function SearchConfigExists(ByVal configName As String) As Boolean
            If TableConfigExistsDict.ContainsKey(configName) Then Return TableConfigExistsDict(configName)

            Dim pt1Graph As Zendelor.AddIn.LibDGraph2.DGraph = App.Config.CID.BaseConfiguration.CustomNode("ConText")
            ' The node looked up is "<TableOfPositionData>.<configName>" under the "Config" child
            ' of the ConText custom node.
            Dim ptNode As Zendelor.AddIn.LibDGraph2.DNode = pt1Graph.Root.GetDescendant("Config").GetDescendant(gFieldMapping.TableOfPositionData & "." & configName)
            If ptNode Is Nothing Then
                TableConfigExistsDict.Add(configName, False)
                Return False
            End If
            TableConfigExistsDict.Add(configName, True)
            Return True
        End Function

        ''' <summary>
        ''' Does nothing for an empty name or a region missing from the result. Otherwise it clears
        ''' the error state, error description and constraint message, and marks the table approved.
        ''' </summary>
        Public Shared Sub SetTabelApprove(ByVal result As Zendelor.AddIn.DRID.RID, ByVal FieldName As String)
            If Not FieldName = "" AndAlso result.Regions.ItemExists(FieldName) Then
                With result.Regions(FieldName).ToTable
                    .ErrorState = Zendelor.AddIn.DRID.EError._None
                    .State = Zendelor.AddIn.DRID.EState.Approved
                    .ErrorDescription = ""
                    .ConstraintMessage = "" 'Extension
                End With
            End If
        End Sub
    End Class

End Namespace
