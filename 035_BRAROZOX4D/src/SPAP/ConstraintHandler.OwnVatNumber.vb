' Checks and repairs extracted invoice fields during constraint evaluation. It checks the
' company's own VAT number against a database table and the company code. It decides whether that
' number must be present for zero tax rates or credit notes from EU vendors abroad. It also checks
' whether a country-specific payment code fits the creditor country. Each constraint reads its
' regions from the dictionary, mostly through modValidation.Region_GetRegionAndValue, matches
' values through gBooster, and records its verdict only by setting region states and language
' messages through gRegionMessages.Region_State_Set. Flags in Globals.SPAP.Config choose which
' branch runs, and a disabled field returns OK at once.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DRID
Imports BRAROZO.Utility
Imports BRAROZO.X4D.SPAP.AccPayGlobals
Imports BRAROZO.X4D.SPAP.modDebug
Namespace SPAP
Partial Class ConstraintHandler

#Region "Helper functions"
  ''' <summary>
  ''' Returns False when the first field's decimal value is greater than the second's, so equal
  ''' values pass. When either text is empty, nothing is compared and the result stays True.
  ''' Example: texts "5" and "3" give False, while "3" and "3" give True. Any exception is rethrown
  ''' as an ApplicationException wrapping the original. The stack trace is appended to the message
  ''' only when the original carries an inner exception.
  ''' </summary>
  Private Function IsDecimalValue1LessThanValue2(ByVal oValue1 As Field, ByVal oValue2 As Field, ByVal Msg As CLanguageTransformer, _
                                      ByVal bError1 As Boolean, ByVal bError2 As Boolean) As Boolean
    Try
      ' The result is preset to True so that both the empty-text path and the not-greater path
      ' pass without a further assignment.
      IsDecimalValue1LessThanValue2 = True
      ' And evaluates both Len calls even when the first is zero; both texts must be non-empty
      ' before either is parsed.
      If (Len(oValue1.Value.Text) > 0 And Len(oValue2.Value.Text) > 0) Then
        Dim nDecimalValue1 As Decimal = CoreApplication.Utilities.VariantFromDecimal(oValue1.Value.Text)
        Dim nDecimalValue2 As Decimal = CoreApplication.Utilities.VariantFromDecimal(oValue2.Value.Text)
        If (nDecimalValue1 > nDecimalValue2) Then
          IsDecimalValue1LessThanValue2 = False
          ' bError1 and bError2 choose independently which field receives the message, so one,
          ' both or neither can be marked; False is returned either way.
          If bError1 Then gRegionMessages.Region_State_Set(oValue1, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, Msg)
          If bError2 Then gRegionMessages.Region_State_Set(oValue2, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, Msg)
        End If
      End If
    Catch ex As Exception
      If (IsNothing(ex.InnerException)) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Works like the decimal comparison above but parses both texts with VariantFromAmount, so
  ''' amount formatting rules apply to the region text instead of decimal ones.
  ''' </summary>
  Private Function IsAmountValue1LessThanValue2(ByVal oValue1 As Field, ByVal oValue2 As Field, ByVal Msg As CLanguageTransformer, _
                                      ByVal bError1 As Boolean, ByVal bError2 As Boolean) As Boolean
    Try
      IsAmountValue1LessThanValue2 = True
      If (Len(oValue1.Value.Text) > 0 And Len(oValue2.Value.Text) > 0) Then
        Dim nVariantValue1 As Decimal = CoreApplication.Utilities.VariantFromAmount(oValue1.Value.Text)
        Dim nVariantValue2 As Decimal = CoreApplication.Utilities.VariantFromAmount(oValue2.Value.Text)
        If (nVariantValue1 > nVariantValue2) Then
          IsAmountValue1LessThanValue2 = False
          If bError1 Then gRegionMessages.Region_State_Set(oValue1, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, Msg)
          If bError2 Then gRegionMessages.Region_State_Set(oValue2, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, Msg)
        End If
      End If
    Catch ex As Exception
      If (IsNothing(ex.InnerException)) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Bei einer Empfängerfirma kommt es vor, dass im Fuß des Rechnungstexts an Stelle des Prozentsatzes ein reiner Wert als Rabatt geführt wird.
  ''' Den Rabatt als Satz berechnet man durch ((Value of Base * Value of Percent)/100)
  ''' Hintergrund: Oft kommt daher für einen Wert, der nicht genau sein muss, z.B. 0.01 bei Skonti, vor, dass nach Durchführung des Constrains der Fehler
  '''              Die Fussbetraege stimmen nicht mehr überein. auftritt, den wir weglassen wollen.
  ''' Abschliessend wird die Differenz des Rabatt Satzes und des Rabatt Wertes auf die Toleranz untersucht, deshalb kann man den Wert der Toleranz auf sagen wir
  ''' 0.1 ansetzen und ist sicherer, Fehler beim angegebenen Skontowert, nicht, ob manchmal entdecken zu können.
  ''' </summary>
  Private Function IsBaseValueProcentDiscount(ByVal Base As Field, ByVal Percent As Field, ByVal Discount As Field, _
                                              ByVal Tolerance As Decimal, _
                                              ByVal bExchangeDiscount As Boolean) As Boolean
    ' Compares Base * Percent / 100 with Discount. Example with Tolerance 0.1: Base 200, Percent 2
    ' and Discount 196 give an expected 4, which differs by 192. The second test finds |4 - (200 -
    ' 196)| = 0 below tolerance, so the discount holds the net amount instead. With
    ' bExchangeDiscount the discount becomes 4 and the final test passes. Without it, 196 stays
    ' and Percent and Discount are marked invalid.
    Try
      ' No path sets the result to False; the outcome shows only in the region states and in a
      ' possibly rewritten Discount text.
      IsBaseValueProcentDiscount = True
      ' An empty text in any of the three fields skips every check and leaves all regions
      ' untouched.
      If (Len(Base.Value.Text) > 0 And Len(Percent.Value.Text) > 0 And Len(Discount.Value.Text) > 0) Then
        Dim vBase As Decimal = CoreApplication.Utilities.VariantFromAmount(Base.Value.Text)
        Dim vProcent As Decimal = CoreApplication.Utilities.VariantFromDecimal(Percent.Value.Text)
        Dim vDicount As Decimal = CoreApplication.Utilities.VariantFromAmount(Discount.Value.Text)
        ' Zero or negative parsed values also skip the checks, so only three positive values are
        ' reconciled.
        If (vBase > 0 And vProcent > 0 And vDicount > 0) Then
          ' Test, ob der Rabattsatz stimmen kann, d.h. der Base/Procent = Value of Discount:
          If (System.Math.Abs(System.Math.Abs(vBase * (vProcent / 100)) - System.Math.Abs(vDicount)) > Tolerance) Then
            ' Test, ob der Rabattwert stimmen kann, d.h. der Base - Discount = Base * (100 - Procent)/100 
            If ((System.Math.Abs(System.Math.Abs(vBase * (vProcent / 100)) - (System.Math.Abs(vBase) - System.Math.Abs(vDicount))) < Tolerance)) Then
              ' Wir erwarten, dass der Satz stimmt und tauschen den Discount Wert gegen den Satz aus:
              If bExchangeDiscount Then
                ' The local discount is overwritten as well as the region text, so the final
                ' tolerance test below compares against the replaced value.
                vDicount = System.Math.Abs(vBase) - System.Math.Abs(vDicount)
                Discount.Value.Text = CoreApplication.Utilities.AmountFromVariant(vDicount)
              End If
            End If
          End If
          ' Gibt es noch einen Fehler, melden wir diesen, nur die 0.01 zu sehen, irritiert den Benutzer!
          If (System.Math.Abs(System.Math.Abs(vBase * (vProcent / 100)) - System.Math.Abs(vDicount)) > Tolerance) Then
            ' The pattern's four placeholders are filled from one pipe-separated argument string:
            ' base, percent, computed discount and given discount. The percent is formatted with
            ' AmountFromVariant as well.
            Dim mLangMessage As CLanguageTransformer = gBooster.GetErrorPattern(62, "Fehler: |1~A| * |2~A|% = |3~A| <> |4~A", _
                                        CoreApplication.Utilities.AmountFromVariant(vBase) + "|" + _
                                        CoreApplication.Utilities.AmountFromVariant(vProcent) + "|" + _
                                        CoreApplication.Utilities.AmountFromVariant(System.Math.Abs(vBase * (vProcent / 100))) + "|" + _
                                        CoreApplication.Utilities.AmountFromVariant(vDicount))
            ' Percent and Discount both receive the message, while Base keeps its state.
            gRegionMessages.Region_State_Set(Percent, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, mLangMessage)
            gRegionMessages.Region_State_Set(Discount, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, mLangMessage)
          End If
        End If
      End If
    Catch ex As Exception
      If (IsNothing(ex.InnerException)) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Marks the region invalid with the given error code and message only when its text is exactly
  ''' empty; any text, including blanks, leaves the state unchanged.
  ''' </summary>
  Private Sub SetContrainMessageIfEmpty(ByVal Msg As CLanguageTransformer, _
                                        ByVal Oregion As Field, _
                                        ByVal ErrorState As EError)
    Try
      If (Oregion.Value.Text = "") Then
        gRegionMessages.Region_State_Set(Oregion, EState.efsIsInvalid, ErrorState, Msg)
      End If
    Catch ex As Exception
      If (IsNothing(ex.InnerException)) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Acts only on regions whose state is efsIsInvalid or higher in the EState ordering. For these
  ''' it clears the constraint message and sets the region tag to Nothing through the manager
  ''' returned by CRegionTagManager.GetNewCRegionTagManager. Regions in lower states keep their
  ''' message and tag.
  ''' </summary>
  Private Sub CleanConstrain(ByVal Oregion As Field)
    Try
      If (Oregion.State >= EState.efsIsInvalid) Then
        Oregion.ConstraintMessage = ""
        CRegionTagManager.GetNewCRegionTagManager.SetRegionTag(Oregion, Nothing)
      End If
    Catch ex As Exception
      If (IsNothing(ex.InnerException)) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Sub

#End Region


  ''' <summary>
  ''' Validates the own sales tax ID. When company codes are found via the receiver, the ID must
  ''' exist in the own-tax-ID table and form a row pair with the extracted company code.
  ''' Alternatives of the recognised ID are tried before the region is rejected. Otherwise the
  ''' branch at the Else only checks that a non-empty ID exists in the table. Every completed path
  ''' returns grvOK.
  ''' </summary>
  Friend Function FieldConstrain_CompanyCodeOwnVatNo(ByVal Result As RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
    modDebug.log_debug("FieldConstrain_CompanyCodeOwnVatNo", "Start")

    ' A disabled own-tax-ID field skips the whole constraint, including the existence-only branch.
    If Not Globals.SPAP.Config.EnabledFields.OwnSalesTaxId.isEnabled() Then Return EGeneratingConstraintReturnValue.grvOK
    ' The pairing check needs both the company-code field and the receiver lookup flag; otherwise
    ' control goes to the existence-only branch.
    If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled AndAlso Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
      Dim regionOwnSalesTaxId As Field = Nothing
      Dim regionCompanyCode As Field = Nothing
      Dim idValue As String = ""
      Dim companyCode As String = ""
      Dim constrainMessageValue As String = ""
      Dim invalidRegion As Boolean = False
      ' Both lookups run before the check, so a failure of either one aborts. The logged reason is
      ' whatever constrainMessageValue holds after the second call.
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CompanyCodeOwnVatNo", Regions, gFieldMapping.OwnSalesTaxId, regionOwnSalesTaxId, idValue, constrainMessageValue) Then invalidRegion = True
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CompanyCodeOwnVatNo", Regions, gFieldMapping.CompanyCode, regionCompanyCode, companyCode, constrainMessageValue) Then invalidRegion = True
      If invalidRegion Then
        modDebug.log_debug("FieldConstrain_CompanyCodeOwnVatNo", "Aborting function: " & constrainMessageValue)
        ' Depending on RaiseErrorOnMissingRegionInFieldConstrain, a missing region either throws
        ' or ends the function without touching any region state.
        If RaiseErrorOnMissingRegionInFieldConstrain Then
          Throw New System.ApplicationException("Aborting function FieldConstrain_CompanyCodeOwnVatNo because " & constrainMessageValue)
        End If
        Exit Function
      End If
      Dim result1() As Integer
      ' An empty ID skips the table lookups and goes to the alternative search in the Else branch.
      If Len(idValue) > 0 Then
        ' This lookup only asks whether the ID occurs in the tax ID column. An empty result array,
        ' with UBound of -1, means an unknown ID and leads to message 215.
        result1 = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, idValue, 3, 10)
        If UBound(result1) >= 0 Then
          ' The ID exists, so the question is whether the ID and company code regions match the
          ' same table row. A match only sets the region to valid, not verified.
          If (Not gBooster.IsPairOfRegionsMatchedViaTableMatch(Result, gFieldMapping.OwnSalesTaxId, gFieldMapping.CompanyCode, gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode)) Then
            ' Each alternative is looked up together with the company code. The first one found
            ' replaces the region value and is marked verified, and the loop stops there.
            If regionOwnSalesTaxId.Alternatives.Count > 0 Then
              Dim match As Boolean = False
              For Each Fld As Value In regionOwnSalesTaxId.Alternatives
                result1 = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, Fld.Text, companyCode, 3, 3, 1)
                If UBound(result1) >= 0 Then
                  ' AssignEx puts the alternative into the region's value, so later constraints
                  ' see the replaced ID rather than the originally read one.
                  regionOwnSalesTaxId.Value.AssignEx(Fld)
                  gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsVerified, Nothing, Nothing)
                  match = True
                  Exit For
                End If
              Next
              ' When no alternative pairs with the company code, the ID region alone is marked
              ' invalid with message 214, which names both regions.
              If Not match Then
                Const messageID As Integer = 214
                Dim errorMessage As CLanguageTransformer = gBooster.GetErrorPattern(messageID, "|1~R| und |2~R| passen nicht zusammen", gBooster.RegionNames(gFieldMapping.OwnSalesTaxId, gFieldMapping.OwnSalesTaxId) & _
                            "|" & gBooster.RegionNames(gFieldMapping.CompanyCode, gFieldMapping.CompanyCode))
                gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
              End If
            Else
              ' With no alternatives to try, the same pairing message is set at once.
              Const messageID As Integer = 214
              Dim errorMessage As CLanguageTransformer = gBooster.GetErrorPattern(messageID, "|1~R| und |2~R| passen nicht zusammen", gBooster.RegionNames(gFieldMapping.OwnSalesTaxId, gFieldMapping.OwnSalesTaxId) & _
                              "|" & gBooster.RegionNames(gFieldMapping.CompanyCode, gFieldMapping.CompanyCode))
              gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
            End If
          Else
            gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsValid, Nothing, Nothing)
          End If
        Else
          ' Unlike the other messages here, 215 is built through Utils.Config rather than
          ' gBooster.
          Dim errorMessage As CLanguageTransformer = Utils.Config.GetErrorPattern(215, "ungültig", "")
          gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
        End If
      Else
        ' For an empty ID, alternatives are searched only when the company code is at least
        ' efsIsValid. If none pairs, the ID region keeps its state and gets no message.
        If regionCompanyCode.State >= EState.efsIsValid AndAlso regionOwnSalesTaxId.Alternatives.Count > 0 Then
          Dim match As Boolean = False
          For Each Fld As Value In regionOwnSalesTaxId.Alternatives
            result1 = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, Fld.Text, companyCode, 3, 3, 1)
            If UBound(result1) >= 0 Then
              regionOwnSalesTaxId.Value.AssignEx(Fld)
              gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsVerified, Nothing, Nothing)
              match = True
              Exit For
            End If
          Next
        End If
      End If
    Else
      ' Existence-only branch, used when company codes are not derived from the receiver.
      Dim regionOwnSalesTaxId As Field = Nothing
      Dim idValue As String = ""
      Dim constrainMessageValue As String = ""
      Dim invalidRegion As Boolean = False
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CompanyCodeOwnVatNo", Regions, gFieldMapping.OwnSalesTaxId, regionOwnSalesTaxId, idValue, constrainMessageValue) Then invalidRegion = True
      If invalidRegion Then
        modDebug.log_debug("FieldConstrain_CompanyCodeOwnVatNo", "Aborting function: " & constrainMessageValue)
        If RaiseErrorOnMissingRegionInFieldConstrain Then
          Throw New System.ApplicationException("Aborting function FieldConstrain_CompanyCodeOwnVatNo because " & constrainMessageValue)
        End If
        Exit Function
      End If
      ' An empty ID sets no state in this branch; a known ID also leaves the state unchanged, and
      ' only an unknown one is marked invalid.
      If Len(idValue) > 0 Then
        Dim result1() As Integer = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, idValue, 3, 10)
        If UBound(result1) >= 0 Then
          ' alles tucoki
        Else
          Dim errorMessage As CLanguageTransformer = Utils.Config.GetErrorPattern(215, "ungültig", "")
          gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
        End If
      End If
    End If
    Return EGeneratingConstraintReturnValue.grvOK
  End Function

  ''' <summary>
  ''' Decides whether the own sales tax ID must be present. Any read zero tax rate, or a credit-note
  ''' document type, makes the rule a candidate. It then applies only if the vendor country is an EU
  ''' country other than the batch default. The own ID region and each non-empty rate region are
  ''' then flagged. When the rule does not apply, a valid ID is promoted to verified.
  ''' </summary>
  Friend Function FieldConstrain_CheckOwnVatNr(ByVal Result As RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
    If Not Globals.SPAP.Config.EnabledFields.OwnSalesTaxId.isEnabled() Then Return EGeneratingConstraintReturnValue.grvOK
    modDebug.log_debug("FieldConstrain_CheckOwnVatNr", "Start")
    Const messageID1 As Integer = 63
    Const messageID2 As Integer = 64
    Const messageID3 As Integer = 65

    Const message1 As String = "1~R| muss vorhanden sein, falls eine Gutschrift vorliegt!"
    Const message2 As String = "1~R| muss vorhanden sein, falls Steuersatz 0 ist und Lieferant aus der EU ist!"
    Const message3 As String = "1~R| muss vorhanden sein, falls Steuersatz 0 ist und Lieferant aus der EU ist!"

    Dim errorMessage As CLanguageTransformer = Nothing
    Dim constrainMessageValue As String = ""

    ' Both configuration flags are needed; otherwise the function returns grvOK without reading
    ' any region.
    If Globals.SPAP.Config.gl_CheckOwnTaxId And Globals.SPAP.Config.gl_TaxRules Then
      Dim regionOwnSalesTaxId As Field = Nothing
      Dim regionTaxRate1 As Field = Nothing
      Dim regionTaxRate2 As Field = Nothing
      Dim regionTaxRate3 As Field = Nothing
      Dim regionTaxRate4 As Field = Nothing
      Dim regionDocumentType As Field = Nothing
      Dim idValue As String = ""
      Dim taxRate1value As Decimal
      Dim taxRate2value As Decimal
      Dim taxRate3value As Decimal
      Dim taxRate4value As Decimal
      Dim docouementTypeValue As String = ""
      Dim invalidRegion As Boolean = False
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.OwnSalesTaxId, regionOwnSalesTaxId, idValue, constrainMessageValue) Then invalidRegion = True
      ' The tax rate lookups fill decimal values, and failure of any one aborts the whole check
      ' like a missing own-ID region.
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.TaxRate1, regionTaxRate1, taxRate1value, constrainMessageValue, True, False) Then invalidRegion = True
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.TaxRate2, regionTaxRate2, taxRate2value, constrainMessageValue, True, False) Then invalidRegion = True
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.TaxRate3, regionTaxRate3, taxRate3value, constrainMessageValue, True, False) Then invalidRegion = True
      If Not modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.TaxRate4, regionTaxRate4, taxRate4value, constrainMessageValue, True, False) Then invalidRegion = True
      ' The document-type lookup result is not tested, so a missing document-type region does not
      ' abort; the IsNothing test below guards its use.
      modValidation.Region_GetRegionAndValue("FieldConstrain_CheckOwnVatNr", Regions, gFieldMapping.DocumentType, regionDocumentType, docouementTypeValue, constrainMessageValue)
      If invalidRegion Then
        modDebug.log_debug("FieldConstrain_CheckOwnVatNr", "Aborting function: " & constrainMessageValue)
        If RaiseErrorOnMissingRegionInFieldConstrain Then
          Throw New System.ApplicationException("Aborting function FieldConstrain_CheckOwnVatNr because " & constrainMessageValue)
        End If
        Exit Function
      End If

      Dim testOnZero As Boolean = False
      Dim vendorCredit As Boolean = False
      Dim testOnEU As Boolean = False

      ' A rate counts as zero only when its field is mapped and its region text is non-empty. A
      ' rate region reading "0" triggers the check, while an empty one is ignored whatever value
      ' was reported for it.
      If Len(gFieldMapping.TaxRate1) > 0 And taxRate1value = 0 AndAlso Len(regionTaxRate1.Value.Text) > 0 Then
        testOnZero = True
      End If
      If Len(gFieldMapping.TaxRate2) > 0 And taxRate2value = 0 AndAlso Len(regionTaxRate2.Value.Text) > 0 Then
        testOnZero = True
      End If
      If Len(gFieldMapping.TaxRate3) > 0 And taxRate3value = 0 AndAlso Len(regionTaxRate3.Value.Text) > 0 Then
        testOnZero = True
      End If
      If Len(gFieldMapping.TaxRate4) > 0 And taxRate4value = 0 AndAlso Len(regionTaxRate4.Value.Text) > 0 Then
        testOnZero = True
      End If

      ' A document type equal to gl_Invoice_GMB or gl_Invoice_GOB marks a vendor credit and also
      ' triggers the zero-rate path.
      If Not IsNothing(regionDocumentType) AndAlso Len(regionDocumentType.Value.Text) > 0 AndAlso (regionDocumentType.Value.Text = Globals.SPAP.Config.gl_Invoice_GMB Or regionDocumentType.Value.Text = Globals.SPAP.Config.gl_Invoice_GOB) Then
        testOnZero = True
        vendorCredit = True
      End If


      Dim vendorCountry As String = ""
      ' testOnZero is reset and set again only for an EU vendor country differing
      ' case-insensitively from the batch default. testOnEU is set for any EU country, including
      ' the default. Example with default "DE": vendor "AT" sets both, vendor "DE" sets only
      ' testOnEU, and a non-EU vendor sets neither.
      If testOnZero Then
        testOnZero = False
        ' When the vendor country cannot be resolved, both flags stay False, so the final Else may
        ' promote the ID region to verified.
        If DetermVendorCountry(Result, vendorCountry) Then
          If IsEUCountryCode(vendorCountry) Then
            testOnEU = True
            If UCase(vendorCountry) <> UCase(Globals.SPAP.Config.gl_Batch_Default_Country) Then
              testOnZero = True
            End If
          End If
        End If
      End If
      ' A credit note from any EU vendor with an empty ID gets message 63. errorMessage is kept,
      ' so the branches below reuse it instead of building message 64 or 65.
      If vendorCredit And testOnEU And idValue = "" Then
        errorMessage = gBooster.GetErrorPattern(messageID1, message1, gBooster.RegionNames(gFieldMapping.OwnSalesTaxId, gFieldMapping.OwnSalesTaxId))
        gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
      End If
      If testOnZero Then
        ' Flags only when the ID region is already efsIsInvalid or higher and its text is empty.
        ' The ID and every non-empty mapped rate region then receive the same message.
        If regionOwnSalesTaxId.State >= EState.efsIsInvalid And Len(idValue) = 0 Then
          If IsNothing(errorMessage) Then errorMessage = gBooster.GetErrorPattern(messageID2, message2, gBooster.RegionNames(gFieldMapping.OwnSalesTaxId, gFieldMapping.OwnSalesTaxId))
          gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
          If Len(gFieldMapping.TaxRate1) > 0 AndAlso Len(regionTaxRate1.Value.Text) > 0 Then
            gRegionMessages.Region_State_Set(regionTaxRate1, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
          End If
          If Len(gFieldMapping.TaxRate2) > 0 AndAlso Len(regionTaxRate2.Value.Text) > 0 Then
            gRegionMessages.Region_State_Set(regionTaxRate2, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
          End If
          If Len(gFieldMapping.TaxRate3) > 0 AndAlso Len(regionTaxRate3.Value.Text) > 0 Then
            gRegionMessages.Region_State_Set(regionTaxRate3, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
          End If
          ' Same rule as for the other three rates, written as nested Ifs.
          If Len(gFieldMapping.TaxRate4) > 0 Then
            If Len(regionTaxRate4.Value.Text) > 0 Then
              gRegionMessages.Region_State_Set(regionTaxRate4, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
            End If
          End If
        ElseIf vendorCredit And Len(idValue) = 0 Then
          If IsNothing(errorMessage) Then errorMessage = gBooster.GetErrorPattern(messageID3, message3, gBooster.RegionNames(gFieldMapping.OwnSalesTaxId, gFieldMapping.OwnSalesTaxId))
          gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, errorMessage)
        End If
      Else
        ' No presence rule applies, so an ID region at efsIsValid or above is promoted to
        ' efsIsVerified.
        If regionOwnSalesTaxId.State >= EState.efsIsValid Then
          gRegionMessages.Region_State_Set(regionOwnSalesTaxId, EState.efsIsVerified, Nothing, Nothing)
        End If
      End If
    End If
    Return EGeneratingConstraintReturnValue.grvOK
  End Function

  ''' <summary>
  ''' Validating constraint that checks a non-empty country-specific code against the creditor
  ''' country through CCheckCodes.CheckCountrySpecificCode; an empty code passes. On failure, the
  ''' message is chosen by the creditor country text and both regions are marked invalid. The
  ''' function then returns vcrvSetInvalid, and vcrvOK in every other case.
  ''' </summary>
  Friend Function FieldConstrain_CheckCountrySpecificCode(ByVal Result As RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EValidatingConstraintReturnValue
    If Not Globals.SPAP.Config.EnabledFields.CountrySpecificCode.isEnabled Then Return EValidatingConstraintReturnValue.vcrvOK
    If Not Globals.SPAP.Config.EnabledFields.CreditorCountry.isEnabled Then Return EValidatingConstraintReturnValue.vcrvOK

    ' Both regions are taken by direct dictionary indexing rather than through
    ' Region_GetRegionAndValue, so no missing-region handling happens here.
    Dim RegionCountrySpecificCode As Field = Regions(gFieldMapping.CountrySpecificCode).ToField
    Dim RegionCreditorCountry As Field = Regions(gFieldMapping.CreditorCountry).ToField
    Dim langMessage As CLanguageTransformer = Nothing

    If Not String.IsNullOrEmpty(RegionCountrySpecificCode.Value.Text) Then
      If Not CCheckCodes.CheckCountrySpecificCode(RegionCountrySpecificCode.Value.Text, RegionCreditorCountry.Value.Text) Then
        Select Case RegionCreditorCountry.Value.Text
          Case "FR"
            langMessage = gBooster.GetErrorPattern(408, "The current value is not a valid SIRET code!", "")
          Case "CH"
            langMessage = gBooster.GetErrorPattern(409, "The current value is not a valid ESR code!", "")
          Case "NO"
            langMessage = gBooster.GetErrorPattern(410, "The current value is not a valid KID code!", "")
          ' An empty creditor country gets a message covering all three code kinds.
          Case String.Empty
            langMessage = gBooster.GetErrorPattern(411, "The current value is not a valid SIRET, ESR or KID code!", "")
          ' Every other country text gets message 412, which names the creditor country region.
          Case Else
            langMessage = gBooster.GetErrorPattern(412, "1~R| does not have a country specific code! The value of this field should be empty!", gBooster.RegionNames(gFieldMapping.CreditorCountry, gFieldMapping.CreditorCountry))
        End Select
        ' Both regions are marked invalid, since either the code or the country can be the wrong
        ' one.
        gRegionMessages.Region_State_Set(RegionCreditorCountry, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, langMessage)
        gRegionMessages.Region_State_Set(RegionCountrySpecificCode, EState.efsIsInvalid, EError.erfValueIsWrongSyntax, langMessage)
        Return EValidatingConstraintReturnValue.vcrvSetInvalid
      End If
    End If

    Return EValidatingConstraintReturnValue.vcrvOK
  End Function

#Region "Helper functions"
  ''' <summary>
  ''' Get the Vendor Country assigned to a Result via the RegionMapping to the VendorID
  ''' </summary>
  ''' <param name="Result">Expecting a valid Result with filled region CreditorID</param>
  ''' <param name="VendorCountryCode">Demanded value is the Country derived via mapping to the VendorID</param>
  ''' <returns>True if a Country could be found via the VendorID, False else</returns>
  ''' <remarks>Same function in ManualValidation</remarks>
  Private Function DetermVendorCountry(ByVal Result As Zendelor.AddIn.DRID.RID, ByRef VendorCountryCode As String) As Boolean
    ' The batch default country is preset, so a caller receives it even when the function returns
    ' False.
    VendorCountryCode = Globals.SPAP.Config.gl_Batch_Default_Country
    DetermVendorCountry = False
    ' determine vendor country
    If (Result.Regions.ItemExists(gFieldMapping.CreditorId)) Then
      Dim regionCreditorId As Zendelor.AddIn.DRID.Field = Result.Regions.Item(gFieldMapping.CreditorId).ToField
      ' vendorID can also be 0, especially for Invoices and Creditnotes.
      ' Advance Payment usually uses specific dedicated creditors for this,
      ' But in case a Materialnumber implements a field CreditorId the content could be a 0.
      ' So the very first condition thest that the 0 identified for the creditor is not treated as a failure.
      If regionCreditorId.State >= Zendelor.AddIn.DRID.EState.efsIsValid Then
        Dim vendorId As String = Trim(regionCreditorId.Value.Text)
        Dim res1() As Integer
        ' gl_Creditor_Accept_Leading_Zeros chooses which of the two gBooster lookups matches the
        ' trimmed vendor ID against the creditor ID column.
        If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then   ' vendorId ABC01234 sollte nicht auf ABC1234 führen!
          res1 = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, vendorId)
        Else
          res1 = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, vendorId)
        End If
        If UBound(res1) >= 0 Then
          ' Only the first matching row is used; its country code column is read from gCatDB by
          ' that row index and the function reports success.
          VendorCountryCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, res1(0))
          DetermVendorCountry = True
        End If
      End If
    End If
  End Function
#End Region

End Class
End Namespace
