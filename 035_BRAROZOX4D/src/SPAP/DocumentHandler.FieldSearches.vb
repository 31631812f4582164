' Fills the invoice header fields (creditor, IBAN, document type, currency, order number and
' invoice number) by running template searches over the document and lookups against the catalog
' database. Each search first skips a region that is designed in the current result, and most also
' skip a field that already has a value or alternatives, so earlier results or user input are
' never overwritten. The creditor search tries the configured methods in order and stops at the
' first one that leaves a value or alternatives, recording that method's name in
' CreditorSearchAlgoFound. In mode 2, the order number search keeps only candidates whose database
' position rows link to the creditor already on the document, so it only narrows anything once the
' creditor field is filled.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.Dbx
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DGraph
Imports Zendelor.AddIn.DRID
Imports BRAROZO.X4D.DOCText
Imports BRAROZO.X4D.SPAP.Utils
Imports BRAROZO.X4D.CAT
Imports BRAROZO.X4D.SPCore

Namespace SPAP
Partial Class DocumentHandler


    ''' <summary>
    ''' Resets CreditorSearchAlgoFound and VatIdListOut first, so a caller sees an empty label and
    ''' Nothing when no method succeeds. Only the DEFAULT method is handed VatIdListOut. Every
    ''' database-backed method is skipped when gl_Databaseless is set, and the custom event is the
    ''' only route left in that case.
    ''' </summary>
    Private Sub FindCreditor(SuperDoc As SuperDoc, ByVal Result As RID, ByRef VatIdListOut As List(Of SimpleMatch))

        CreditorSearchAlgoFound = ""
        VatIdListOut = Nothing
        If gSPCore.IsRegionDesigned(gFieldMapping.CreditorId, Result) Then Exit Sub

        ' If the creditor already has a value or alternatives, for example from a learned
        ' template, no search runs and "ALLREADYFILLED" is recorded as the finding method.
        If FoundCreditor(SuperDoc, Result, "ALLREADYFILLED") Then
            Exit Sub
        End If

        If Globals.SPAP.Config.gl_Context_CreditorSearch <> "" Then
            Dim tempArray As String()
            ' A pipe takes precedence over commas as the separator: "DEFAULT,XPRO" splits on
            ' commas, but "DEFAULT|XPRO,EPRO" gives "DEFAULT" and "XPRO,EPRO", and the second
            ' entry then falls through to the custom event as one name.
            If InStr(Globals.SPAP.Config.gl_Context_CreditorSearch, "|") > 0 Then
                tempArray = Split(Globals.SPAP.Config.gl_Context_CreditorSearch, "|")
            Else
                tempArray = Split(Globals.SPAP.Config.gl_Context_CreditorSearch, ",")
            End If
            ' The list order is the attempt order, and the first method that succeeds ends the
            ' whole sub with Exit Sub.
            For i As Integer = LBound(tempArray) To UBound(tempArray)
                Dim CurrentCompanyCode As String = ""

                ' The company code is re-read on every pass and stays empty when the region is
                ' absent, so the filtered searches then receive an empty code.
                If Result.Regions.ItemExists(gFieldMapping.CompanyCode) Then
                    CurrentCompanyCode = Result.Regions.Item(gFieldMapping.CompanyCode).ToField().Value.Text
                End If

                ' The method names are matched without regard to case, but FoundCreditor and the
                ' custom-creditor branch receive the entry with its original casing as the label.
                Select Case UCase(tempArray(i))
                    Case "DEFAULT"
                        If Not Globals.SPAP.Config.gl_Databaseless Then
                            log_debug("FindCreditor", "Default context search method")
                            ' This branch exits only on a True return and does not call
                            ' FoundCreditor itself, so no label is recorded here.
                            If DefaultCreditorSearch(SuperDoc, Result, VatIdListOut) = True Then Exit Sub
                        End If
                    Case "XPRO"
                        If Not Globals.SPAP.Config.gl_Databaseless Then
                            log_debug("FindCreditor", "extended search XPRO")
                            ' With company code filtering on, XPRO restricts candidates by the
                            ' company code column of the creditor table, while EPRO uses the
                            ' column of the creditor extension table.
                            If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                                CreditorSearchAndFilter(SuperDoc, Result, "XPRO", CurrentCompanyCode, gDatabaseMapping.CreditorData.ColumnCompanyCode)
                            Else
                                CreditorSearchAndFilter(SuperDoc, Result, "XPRO")
                            End If
                            ' make sure that the returned result is really unique in order to avoid data-mismatches in the invoice
                            gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.CreditorId, True, False)
                            ' FoundCreditor may drop alternatives that do not match the company
                            ' code, so a search that produced candidates can still fail here, and
                            ' the loop then moves on to the next method.
                            If FoundCreditor(SuperDoc, Result, "XPRO") Then
                                Exit Sub
                            End If
                        End If
                    Case "EPRO"
                        If Not Globals.SPAP.Config.gl_Databaseless Then
                            log_debug("FindCreditor", "extended search EPRO")
                            If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                                CreditorSearchAndFilter(SuperDoc, Result, "EPRO", CurrentCompanyCode, gDatabaseMapping.CreditorExtensionData.ColumnCompanyCode)
                            Else
                                CreditorSearchAndFilter(SuperDoc, Result, "EPRO")
                            End If
                            ' make sure that the returned result is really unique in order to avoid data-mismatches in the invoice
                            gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.CreditorId, True, False)
                            If FoundCreditor(SuperDoc, Result, "EPRO") Then
                                Exit Sub
                            End If
                        End If
                    Case "DACTYLOGRAM"
                        ' The dactylogram search needs both database access and a training setup
                        ' that uses the creditor id.
                        If Not Globals.SPAP.Config.gl_Databaseless And gTraining.CreditorIdIsUsed Then
                            ExecuteDactylogramSearch(SuperDoc, Result)
                            If FoundCreditor(SuperDoc, Result, tempArray(i)) Then
                                Exit Sub
                            End If
                        End If

                    Case Else
                        ' Any other name is raised as a project event. When a handler claims it
                        ' with True but fills nothing, the loop simply continues. When no handler
                        ' claims it, the name is logged as unknown and the loop also continues.
                        If Globals.SPAP.FireProject_CustomCreditorSearchEvent(SuperDoc, Result, UCase(tempArray(i))) Then
                            '-> wenn Rückgabe true
                            If FoundCreditor(SuperDoc, Result, tempArray(i)) Then
                                Exit Sub
                            End If
                        Else
                            log_error("FindCreditor", "Unknown command! " & UCase(tempArray(i)))
                        End If
                End Select
            Next i
        End If


    End Sub

    ''' <summary>
    ''' Returns True when the creditor region has a value or at least one alternative, and then
    ''' stores SearchAlgoName in CreditorSearchAlgoFound. It returns False when the region does not
    ''' exist or is empty. When company code filtering applies, the alternatives are filtered first,
    ''' so the outcome reflects what survives the filter.
    ''' </summary>
    Private Function FoundCreditor(SuperDoc As SuperDoc, ByVal Result As RID, SearchAlgoName As String) As Boolean

        FoundCreditor = False

        If (Result.Regions.ItemExists(gFieldMapping.CreditorId)) Then
            ' Filtering needs both the CompanyCode field to be enabled and gl_FilterOnCompanyCode
            ' to be set. It then keeps only the alternatives whose creditor row carries the
            ' document's company code.
            If (Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode) Then
                If (Result.Regions(gFieldMapping.CreditorId).ToField().Alternatives.Count > 0) Then
                    gBooster.FilterRegionAlternativesAgainstRegionValueViaTableMatch(SuperDoc, Result, gFieldMapping.CreditorId, gFieldMapping.CompanyCode, gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode, True, False)
                End If
            End If

            ' A set value is checked before the alternatives, so the log names the chosen id in
            ' preference to a candidate count.
            If Result.Regions(gFieldMapping.CreditorId).ToField().Value.Text <> "" Then
                log_debug("FoundCreditor", SearchAlgoName & " has found creditor with id = " & Result.Regions(gFieldMapping.CreditorId).ToField().Value.Text)
                CreditorSearchAlgoFound = SearchAlgoName
                Return True
            End If
            If (Result.Regions(gFieldMapping.CreditorId).ToField().Alternatives.Count > 0) Then
                log_debug("FoundCreditor", SearchAlgoName & " has found several creditors, " & Result.Regions(gFieldMapping.CreditorId).ToField().Alternatives.Count)
                CreditorSearchAlgoFound = SearchAlgoName
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs the add-in's IBAN finder over the whole document, but only while the IBAN field is
    ''' enabled, not designed, and still empty with no alternatives.
    ''' </summary>
    Friend Sub ExecuteIBANSearch(SuperDoc As SuperDoc, Result As RID)

        If Globals.SPAP.Config.EnabledFields.CreditorIBAN.isEnabled = False Then
            Return
        End If

        If gSPCore.IsRegionDesigned(gFieldMapping.CreditorIBAN, Result) Then Exit Sub

        ' this search will only have effect when the IBAN-Region value is not filled yet by the user and if no alternatives have been found by a learned template
        Dim IBANF As DContext.SolutionSupport.Invoices.IBANFinder
        Dim foundIBANs As List(Of IRecoItem)
        Dim Field As Field
        Field = Result.Regions(gFieldMapping.CreditorIBAN).ToField()

        If Field.Value.Text = "" And Field.Alternatives.Count = 0 Then
            IBANF = DXBooster.ObjectFactory.CreateIBANFinder()
            foundIBANs = IBANF.DoSearch(SuperDoc)
            If foundIBANs IsNot Nothing Then
                Dim Stemp As New DCore.SearchResult
                ' Each hit is copied into a SimpleMatch inside a fresh SearchResult, so the
                ' finder's items can be applied like any template search result.
                For Each foundIBAN As DContext.IRecoItem In foundIBANs
                    Dim simpleMatch As New SimpleMatch
                    gSPCore.CopyIRecoItemToSimpleMatch(foundIBAN, simpleMatch)
                    Stemp.Alternatives.Add(simpleMatch)
                Next

                gSPCore.ApplySearchResultToField(Stemp, Result, gFieldMapping.CreditorIBAN, False)

                ' Only a single candidate is promoted to the value. With two or more, the value
                ' stays empty and the candidates remain as alternatives for the user to choose
                ' from.
                If Field.Alternatives.Count = 1 Then
                    Field.Value.AssignEx(Field.Alternatives(0))
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the internal "SPAPintSPAP" template, suffixed with a document-type search taken from
    ''' the resources, and only while the field is empty with no alternatives. A missing template is
    ''' logged rather than raised.
    ''' </summary>
    Friend Sub ExecuteDocTypeSearch(SuperDoc As SuperDoc, Result As RID)

        If gSPCore.IsRegionDesigned(gFieldMapping.DocumentType, Result) Then Exit Sub

        Dim Field As Field
        Field = Result.Regions(gFieldMapping.DocumentType).ToField()

        If Field.Value.Text = "" And Field.Alternatives.Count = 0 Then
            If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                Dim SearchResult As DCore.SearchResult
                SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintDocType)

                If SearchResult IsNot Nothing Then
                    App.Utilities.SearchResultToRID(SearchResult, Result, gFieldMapping.DocumentType)

                    ' An ambiguous document type is not preset: with more than one alternative the
                    ' value is cleared and the user must pick.
                    If Field.Alternatives.Count > 1 Then
                        Field.Value.Clear()
                    End If
                End If
            Else
                log_error("ExecuteDocTypeSearch", "Field SPAPintSPAP is missing! Search cannot be done.")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Uses the same internal template as the document-type search, with a currency suffix, then
    ''' reduces duplicate currency texts among the alternatives to one each.
    ''' </summary>
    Friend Sub ExecuteCurrencySearch(SuperDoc As SuperDoc, Result As RID)

        If gSPCore.IsRegionDesigned(gFieldMapping.Currency1, Result) Then Exit Sub

        Dim Field As Field
        Field = Result.Regions(gFieldMapping.Currency1).ToField()

        If Field.Value.Text = "" And Field.Alternatives.Count = 0 Then

            If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                Dim SearchResult As DCore.SearchResult
                SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintCurrency)

                If SearchResult IsNot Nothing Then
                    App.Utilities.SearchResultToRID(SearchResult, Result, gFieldMapping.Currency1)

                    If Result.Regions(gFieldMapping.Currency1).ToField().Alternatives.Count > 1 Then
                        Dim newCurrencies = New List(Of String)
                        ' The walk runs from the end so that Remove(index) never shifts an entry
                        ' not yet visited, and the occurrence with the highest index survives. For
                        ' example, EUR, USD, EUR gives: index 2 EUR kept, index 1 USD kept, index
                        ' 0 EUR removed, leaving USD, EUR.
                        For altCounter As Integer = Result.Regions(gFieldMapping.Currency1).ToField().Alternatives.Count - 1 To 0 Step -1
                            If Not newCurrencies.Contains(Result.Regions(gFieldMapping.Currency1).ToField().Alternatives(altCounter).Text) Then
                                newCurrencies.Add(Result.Regions(gFieldMapping.Currency1).ToField().Alternatives(altCounter).Text)
                            Else
                                Result.Regions(gFieldMapping.Currency1).ToField().Alternatives.Remove(altCounter)
                            End If
                        Next
                    End If
                End If
            Else
                log_error("ExecuteCurrencySearch", "Field SPAPintSPAP is missing! Search cannot be done.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Search mode -1 or below disables the search. Mode 0 searches the document by template or by
    ''' key/value pairing, modes 1 and 2 use a database-backed template, and any other mode throws.
    ''' Nothing runs unless the field is empty with no alternatives.
    ''' </summary>
    Friend Sub ExecuteOrderNumberSearch(SuperDoc As SuperDoc, Result As RID)

        Dim SearchResult As DCore.SearchResult
        If gSPCore.IsRegionDesigned(gFieldMapping.OrderNumber, Result) Then Exit Sub

        If Globals.SPAP.Config.gl_OrderNumberSearchMode > -1 And gFieldMapping.OrderNumber <> "" Then
            If Result.Regions(gFieldMapping.OrderNumber).ToField().Value.Text = "" And Result.Regions(gFieldMapping.OrderNumber).ToField().Alternatives.Count = 0 Then
                'Direct search
                SearchResult = Nothing
                If Globals.SPAP.Config.gl_OrderNumberSearchMode = 0 Then
                    ' A single configured template is preferred. Key/value pairing is the fallback
                    ' and needs both the key template and the value template to exist.
                    If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0) Then
                        SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0)
                    ElseIf App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0Key) And App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0Value) Then
                        Dim SearchResultKeys As DCore.SearchResult
                        Dim SearchResultValues As DCore.SearchResult
                        SearchResultKeys = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0Key)
                        ' Only the value search is constrained by the order number regular
                        ' expression. The keys are found unconstrained and then paired with nearby
                        ' values by position.
                        SearchResultValues = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_OrderNoMode0Value, Globals.SPAP.Config.gl_OrderNumberRegExp)
                        If SearchResultKeys IsNot Nothing And SearchResultValues IsNot Nothing Then
                            SearchResult = gSPCore.MatchValuesToKeys(SearchResultKeys, SearchResultValues, Globals.SPAP.Config.gl_OrderNumberRegExp, SPCore.SPCore.EKVS_ResultMode.SelectBest, 2, 10000.0F, _
                                                                     SPCore.SPCore.EKVS_Position.RightCenter Or SPCore.SPCore.EKVS_Position.LowerLeft Or SPCore.SPCore.EKVS_Position.LowerMiddle Or SPCore.SPCore.EKVS_Position.LowerRight, _
                                                                     SPCore.SPCore.EKVS_Position.RightCenter Or SPCore.SPCore.EKVS_Position.LowerLeft Or SPCore.SPCore.EKVS_Position.LowerMiddle Or SPCore.SPCore.EKVS_Position.LowerRight, _
                                                                     SPCore.SPCore.EKVS_Position.RightBelow, SPCore.SPCore.EKVS_Position.RightBelow)
                        End If
                    End If

                    ' An empty result is not applied, so a field left empty by the search stays
                    ' untouched.
                    If SearchResult IsNot Nothing Then
                        If Not SearchResult.IsEmpty Then
                            gSPCore.ApplySearchResultToField(SearchResult, Result, gFieldMapping.OrderNumber, False)
                        End If
                    End If

                ElseIf Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 Or Globals.SPAP.Config.gl_OrderNumberSearchMode = 2 Then
                    If Not Globals.SPAP.Config.gl_Databaseless Then
                        If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_OrderNoMode1or2) Then
                            SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_OrderNoMode1or2)
                            If SearchResult IsNot Nothing Then
                                If Not SearchResult.IsEmpty Then
                                    ' Mode 2 narrows the candidates to orders linked to the
                                    ' document's creditor before anything is applied. Mode 1
                                    ' applies all hits.
                                    If Globals.SPAP.Config.gl_OrderNumberSearchMode = 2 Then
                                        If Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then
                                            Call FilterOrderNumberSearchResultByCreditorId(Result, SearchResult)
                                        End If
                                    End If
                                    gSPCore.ApplySearchResultToField(SearchResult, Result, gFieldMapping.OrderNumber, True)
                                    Dim imageHeight As Integer = 0
                                    ' The image height is only taken when the first child sheet is
                                    ' not deleted. Otherwise it stays 0 and the positional filter
                                    ' below is skipped.
                                    If SuperDoc.Children.Count > 0 AndAlso SuperDoc.Children.Item(0).ClassData.ToSheet().State <> EDocState.sDeleted Then
                                        imageHeight = Result.Sheets.Item(0).Front.ImageHeight
                                    End If
                                    If imageHeight > 0 Then
                                        Dim altParent As Zendelor.AddIn.DRID.Values = Result.Regions(gFieldMapping.OrderNumber).ToField().Alternatives
                                        For idx As Integer = Result.Regions(gFieldMapping.OrderNumber).ToField().Alternatives.Count - 1 To 0 Step -1
                                            ' Keeps only candidates on sheet 0 that start in the
                                            ' upper half of the page. With an image height of 3000
                                            ' the cut-off is 1500, so a top of 400 stays while a
                                            ' top of 1600, or any hit on sheet 1, is removed.
                                            If altParent(idx).SheetIndex <> 0 OrElse altParent(idx).BoundingBox.Top > imageHeight / 2 Then
                                                altParent.Remove(idx)
                                            End If
                                        Next

                                        ' After filtering, the first remaining candidate becomes
                                        ' the value if none is set yet.
                                        If Result.Regions(gFieldMapping.OrderNumber).ToField().Alternatives.Count > 0 Then
                                            If String.IsNullOrEmpty(Result.Regions(gFieldMapping.OrderNumber).ToField().Value.Text) Then
                                                Result.Regions(gFieldMapping.OrderNumber).ToField().Value.AssignEx(Result.Regions(gFieldMapping.OrderNumber).ToField().Alternatives(0))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' For example, a configured mode of 3 lands here and aborts processing with an
                    ' exception.
                    Throw New ApplicationException("Invalid OrderNumberSearchMode: " & Globals.SPAP.Config.gl_OrderNumberSearchMode)
                End If
                ' De-duplication runs for every accepted mode, even when nothing was searched,
                ' such as modes 1 or 2 without a database.
                gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.OrderNumber, True)
            End If
        End If

    End Sub

    Friend Sub FilterOrderNumberSearchResultByCreditorId(Result As RID, ByRef OrderNumberResult As DCore.SearchResult)

        ' if CreditorId has been found, then every Alternative of OrderNumber must be checked if linked CreditorId of the Position-Row is the same as the Alternative 

        Dim CreditorIdByDocument As String
        Dim OrderNumberSearchResultAlternative As SimpleMatch
        Dim _fullMatchingPosition() As Integer
        Dim CreditorIdByDatabaselink As String
        Dim foundDatabaseEntry As Boolean

        ' An empty creditor id on the document leaves the search result completely unchanged.
        CreditorIdByDocument = Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
        If String.IsNullOrEmpty(CreditorIdByDocument) = False Then
            ' The walk runs backwards because alternatives are removed during the loop.
            For OrderNumberAlternativeIndex As Integer = OrderNumberResult.Alternatives.Count - 1 To 0 Step -1
                OrderNumberSearchResultAlternative = OrderNumberResult.Alternatives.Item(OrderNumberAlternativeIndex)

                ' Position rows are looked up by order number with leading zeros ignored. An
                ' alternative with no matching row at all is dropped.
                _fullMatchingPosition = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, OrderNumberSearchResultAlternative.Value)
                If _fullMatchingPosition.Length > 0 Then
                    ' Leading zeros are stripped from both sides, so a document id of "000123"
                    ' matches a database id of "123".
                    CreditorIdByDocument = String_DeleteLeadingZeros(CreditorIdByDocument)
                    foundDatabaseEntry = False
                    For Each _posrowid As Integer In _fullMatchingPosition
                        CreditorIdByDatabaselink = String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, _posrowid))
                        If CreditorIdByDatabaselink = CreditorIdByDocument Then
                            foundDatabaseEntry = True
                            Exit For
                        End If
                    Next
                    ' An alternative survives only if at least one of its position rows links to
                    ' the document's creditor.
                    If foundDatabaseEntry = False Then
                        OrderNumberResult.Alternatives.Remove(OrderNumberSearchResultAlternative)
                    End If
                Else
                    OrderNumberResult.Alternatives.Remove(OrderNumberSearchResultAlternative)
                End If
            Next OrderNumberAlternativeIndex

            ' If every candidate was dropped, the value is cleared too, so no stale order number
            ' is applied afterwards.
            If OrderNumberResult.Alternatives.Count = 0 Then
                OrderNumberResult.Value = String.Empty
            End If
        End If

    End Sub


    ''' <summary>
    ''' Follows the same flow as order number mode 0: either a single template is used, or keys and
    ''' values are searched separately and paired. In the pairing case, the result and the order
    ''' number and document date field names are also passed to the matcher.
    ''' </summary>
    Friend Sub ExecuteInvoiceNumberSearch(SuperDoc As SuperDoc, Result As RID)

        If gSPCore.IsRegionDesigned(gFieldMapping.InvoiceNumber, Result) Then Exit Sub

        Dim SearchResult As DCore.SearchResult

        If gFieldMapping.InvoiceNumber <> "" Then
            If Result.Regions(gFieldMapping.InvoiceNumber).ToField().Value.Text = "" And Result.Regions(gFieldMapping.InvoiceNumber).ToField().Alternatives.Count = 0 Then
                'Direct search
                SearchResult = Nothing
                If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_InvNo) Then
                    SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_InvNo)
                ElseIf App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_InvNoKey) And App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_InvNoValue) Then
                    Dim SearchResultKeys As DCore.SearchResult
                    Dim SearchResultValues As DCore.SearchResult
                    SearchResultKeys = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_InvNoKey)
                    SearchResultValues = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_InvNoValue, Globals.SPAP.Config.gl_InvoiceNumberRegExp)
                    If SearchResultKeys IsNot Nothing And SearchResultValues IsNot Nothing Then
                        SearchResult = gSPCore.MatchValuesToKeys(Result, New List(Of String)(New String() _
                                            {gFieldMapping.OrderNumber, gFieldMapping.DocumentDate}), SearchResultKeys, SearchResultValues, Globals.SPAP.Config.gl_InvoiceNumberRegExp, SPCore.SPCore.EKVS_ResultMode.SelectBest, 2 _
                                            , 10000.0F, SPCore.SPCore.EKVS_Position.RightCenter Or SPCore.SPCore.EKVS_Position.LowerLeft Or SPCore.SPCore.EKVS_Position.LowerMiddle Or SPCore.SPCore.EKVS_Position.LowerRight _
                                            , SPCore.SPCore.EKVS_Position.RightCenter Or SPCore.SPCore.EKVS_Position.LowerLeft Or SPCore.SPCore.EKVS_Position.LowerMiddle Or SPCore.SPCore.EKVS_Position.LowerRight _
                                               , SPCore.SPCore.EKVS_Position.RightBelow, SPCore.SPCore.EKVS_Position.RightBelow)

                    End If
                End If

                ' De-duplication here runs only when a search actually returned a result, even an
                ' empty one.
                If SearchResult IsNot Nothing Then
                    If Not SearchResult.IsEmpty Then
                        gSPCore.ApplySearchResultToField(SearchResult, Result, gFieldMapping.InvoiceNumber, False)
                    End If

                    gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.InvoiceNumber, True)
                End If
            End If
        End If

    End Sub

End Class
End Namespace
