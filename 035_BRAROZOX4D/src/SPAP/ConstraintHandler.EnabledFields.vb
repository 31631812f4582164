' Disables each text region and each table cell whose name the configuration does not list as
' enabled, and clears its error state. It also holds two private helpers. One tests EU membership
' by looking a country code up in a tax table. The other computes a line's share of a total, using
' a formula picked by keywords in a rule name.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn

Namespace SPAP
Partial Friend Class ConstraintHandler


   Private Function IsEUCountryCode(ByVal CountryCode As String) As Boolean

      Dim ReturnValue As Boolean = False

      ' An empty code skips the lookup and yields False.
      If Len(CountryCode) > 0 Then
         Dim region() As Integer = gBooster.FullMatch(gDatabaseMapping.TaxEUData.Name, gDatabaseMapping.TaxEUData.ColumnCountryCode, CountryCode, 1, 2)
         ' Any matching row means the code counts as EU.
         If UBound(region) >= 0 Then
            ReturnValue = True
         End If
      End If

      Return ReturnValue

   End Function

   Private Function CalculatePricingUnitBasedOnRule(ByVal TableRuleName As String, ByVal Quantity As Decimal, ByVal SinglePrice As Decimal, ByVal Discount As Decimal, ByVal TotalAmount As Decimal, ByVal ExtraCharge As Decimal, ByVal DiscountRate As Decimal) As Decimal

      ' Guards both divisors used below against division by zero.
      If TotalAmount = 0 OrElse (TotalAmount - ExtraCharge) = 0 Then
         Return 0
      End If

      ' Order matters: "DiscountAmount" and "DiscountExtraCharge" also contain "Discount", so they
      ' must be tested first. For example, 2 × 10 − 5 over 20 − 5 gives 1. Names matching no
      ' keyword fall through to 0.
      If TableRuleName.Contains("DiscountAmount") Then
         Return ((Quantity * SinglePrice) - Discount) / (TotalAmount - ExtraCharge)
      ElseIf TableRuleName.Contains("DiscountExtraCharge") Then
         Return ((Quantity * SinglePrice) * ((100 - Math.Abs(DiscountRate)) / 100)) / (TotalAmount - ExtraCharge)
      ElseIf TableRuleName.Contains("Discount") Then
         Return ((Quantity * SinglePrice) * ((100 - Math.Abs(DiscountRate)) / 100)) / TotalAmount
      ElseIf TableRuleName.Contains("ExtraCharge") Then
         Return (Quantity * SinglePrice) / (TotalAmount - ExtraCharge)
      ElseIf TableRuleName.Contains("Simple") Then
         Return (Quantity * SinglePrice) / TotalAmount
      End If
      Return 0

   End Function

   Public Function FieldConstrain_EnabledFields(ByVal Result As RID, ByVal Fields As RegionsDictionary) As EGeneratingConstraintReturnValue

      For Each currentRegion As Region In Result.Regions
         Select Case currentRegion.RegionType
            Case ERegionType.Table
               Dim table As DRID.Table = currentRegion.ToTable()
               For Each currentRow As Row In table.Rows
                  For Each currentCell As Region In currentRow.Regions
                     ' Clearing the error state keeps disabled fields from reporting errors.
                     If Not Globals.SPAP.Config.EnabledFields.IsEnabled(currentCell.Name) Then
                        currentCell.State = EState.Disabled
                        currentCell.ErrorState = EError.None
                     End If
                  Next
               Next
            Case ERegionType.Text
               If Not Globals.SPAP.Config.EnabledFields.IsEnabled(currentRegion.Name) Then
                  currentRegion.State = EState.Disabled
                  currentRegion.ErrorState = EError.None
               End If
         End Select
      Next

      Return EGeneratingConstraintReturnValue.None

   End Function


End Class
End Namespace
