' Checks identification numbers by their check digits: Australian business numbers, New Zealand
' GST numbers, French, Swiss and Norwegian codes selected by country, and 13-digit article numbers
' answered through a candidate check event. CheckCountrySpecificCode sends a code to the SIRET,
' ESR or KID check, and each of those tests a digit pattern and then applies a shared modulus
' routine. The NZ check computes its digit with CalculateCheckDigit, which sums through
' CalculateSum. The routines keep no state between calls.
Imports Zendelor.AddIn.DRID

Namespace SPAP

	Friend Class CCheckCodes

#Region "Checking Numbers specific to countries"

        ''' <summary>
        ''' True only for eleven digit characters whose weighted sum, after one is subtracted from
        ''' the first digit, is a multiple of 89. Example "00000000000": the sum is -1 * 10 = -10,
        ''' and -10 Mod 89 is -10, so False.
        ''' </summary>
        Public Shared Function CheckABNFormat(ByVal sABN As String) As Boolean
			'-- code of the checking routine is taken originally from aph applied health payments www.aph.gov.au
			'-Checknumber is returned as boolean True or False
			'------------------------------
			'--Checks is correct Format
			'------------------------------
			Dim CheckModulus As Integer
			Dim CheckDigit As String
			Dim CheckFormat As New System.Text.RegularExpressions.Regex("([0-9]{11})")

			Dim ABNArray(10) As Integer
			ABNArray(0) = 0
			ABNArray(1) = 0
			ABNArray(2) = 0
			ABNArray(3) = 0
			ABNArray(4) = 0
			ABNArray(5) = 0
			ABNArray(6) = 0
			ABNArray(7) = 0
			ABNArray(8) = 0
			ABNArray(9) = 0
			ABNArray(10) = 0

			Dim CalcArray() As Integer = ABNArray
			Dim WeightArray() As Integer = {10, 1, 3, 5, 7, 9, 11, 13, 15, 17, 19}

			Dim I As Integer
			'checking format
			If CheckFormat.IsMatch(sABN) And sABN.Length = 11 Then

				For I = 0 To 10
					CheckDigit = sABN.ToCharArray()(I)
					CalcArray(I) = Convert.ToInt32(CheckDigit)

				Next

				'Subtract 1 from the 1st digit byte

				CalcArray(0) = CalcArray(0) - 1
				'Multiply DIGIT X WEIGHT
				For I = 0 To 10
					CheckModulus += CalcArray(I) * WeightArray(I)
				Next


				If CheckModulus Mod 89 = 0 Then
					Return True
                Else
                    Return False
				End If
			End If

			Return False

		End Function

		''' <summary>
		''' The last digit checks the rest, padded to eight places, mod 11. Example "12345674": base
		''' "01234567" with weights 3,2,7,6,5,4,3,2 sums to 106; 106 Mod 11 = 7 and 11 - 7 = 4
		''' equals the last digit, so True. Values outside the range tested below return False.
		''' </summary>
		Public Shared Function CheckNZGSTNumberFormat(ByVal GSTNumber As String) As Boolean
			'CheckCode originayl from https://www.ird.govt.nz/software-vendors/technical/checkdigit.html
			'Enables check of the 8 or 9 digit format NZ gst numbers.

			Dim CheckFormat As New System.Text.RegularExpressions.Regex("^([0-9]{8,9})$")
			If CheckFormat.IsMatch(GSTNumber) Then

				If GSTNumber.Length = 8 OrElse GSTNumber.Length = 9 Then

					Dim WeightArray1() As Integer = {3, 2, 7, 6, 5, 4, 3, 2}
					Dim WeightArray2() As Integer = {7, 4, 3, 2, 5, 2, 7, 6}

					Dim NumericPart As Integer

					NumericPart = Convert.ToInt32(GSTNumber)

					If NumericPart > 10000000 AndAlso NumericPart < 150000000 Then
						Dim BasePart As Integer = NumericPart \ 10
						Dim BaseNumber As String = BasePart.ToString
						' An 8-digit input leaves a 7-digit base, and the leading zero lines it up
						' with the eight weights.
						If BaseNumber.Length = 7 Then
							BaseNumber = "0" & BaseNumber
						End If
						Dim CheckDigitProvided As Integer = NumericPart Mod 10

						Dim CheckDigitCalculated As Integer = CalculateCheckDigit(BaseNumber, WeightArray1)
						' If the second weight set also gives 10, no single provided digit can
						' match, so the result is False.
						If CheckDigitCalculated = 10 Then
							CheckDigitCalculated = CalculateCheckDigit(BaseNumber, WeightArray2)
						End If

						Return (CheckDigitCalculated = CheckDigitProvided)

					End If
				End If
			End If

			Return False

		End Function

		''' <summary>
		''' Unknown country codes return False without any check; an empty country accepts the code
		''' if the SIRET, ESR or KID check passes, tried in that order.
		''' </summary>
		Public Shared Function CheckCountrySpecificCode(ByRef sCode As String, ByRef sCountry As String) As Boolean

			Select Case sCountry
				Case "FR"
					If CheckSIRET(sCode) = True Then
						Return True
					End If
				Case "CH"
					If CheckESR(sCode) = True Then
						Return True
					End If
				Case "NO"
					If CheckKID(sCode) = True Then
						Return True
					End If
				Case String.Empty
					If CheckSIRET(sCode) = True OrElse CheckESR(sCode) = True OrElse CheckKID(sCode) = True Then
						Return True
					End If
			End Select

			Return False

		End Function

		Private Shared Function CheckSIRET(ByRef sSIRET As String) As Boolean

			If e_RegExpMatchStringNoCase("[0-9]{14}", sSIRET) = True Then
				If CheckMod10(sSIRET) = True Then
					Return True
				End If
			End If

			Return False

		End Function

		Private Shared Function CheckESR(ByRef sESR As String) As Boolean


			'KONTROLLZIFFERNBERECHNUNG BEI 16 - UND 27 - STELLIGEN ESR - / ESR + - TEILNEHMERNUMMERN


			If e_RegExpMatchStringNoCase("([0-9]{16})|([0-9]{27})", sESR) = True Then
				If CheckMod10Recursiv(sESR) = True Then
					Return True
				End If
			End If

			Return False

		End Function

		''' <summary>
		''' Valid if the mod 10 check passes (tried only when there is no trailing hyphen) or the
		''' mod 11 check passes, where a trailing hyphen stands for check value 10. The final Return
		''' Nothing converts to False.
		''' </summary>
		Private Shared Function CheckKID(ByVal sKID As String) As Boolean

			'Kontrollnummer			(KID)							
			'Datum: Januar 2006									

			If e_RegExpMatchStringNoCase("[0-9]{2,24}([0-9\-])?", sKID) = True Then

				If sKID.EndsWith("-") = False Then
					If CheckMod10(sKID) = True Then Return True
				End If

				If CheckMod11(sKID) = True Then Return True

			Else
				Return False
			End If

			Return Nothing

		End Function

		Private Shared Function CodeIsNumeric(ByVal teststring As String) As Boolean

			Return Not String.IsNullOrEmpty(teststring) AndAlso Not teststring.ToCharArray.Any(Function(x) x < "0"c OrElse x > "9"c)

		End Function

		''' <summary>
		''' Carries a value through the table: each digit sets the carry to table((carry + digit)
		''' Mod 10), and the code is valid when the final carry is 0. Example "11": table(1) = 9,
		''' then table(0) = 0, so True.
		''' </summary>
		Private Shared Function CheckMod10Recursiv(ByVal sValue As String) As Boolean

			Dim Len As Integer

			Len = sValue.Length
			Dim tabelle As String = "0946827135"
			Dim Uebertrag As Integer = 0
			For i As Integer = 0 To Len - 1
				Uebertrag = CInt(tabelle.Substring((Uebertrag + CInt(sValue.Substring(i, 1))) Mod 10, 1))
			Next

			If Uebertrag = 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' The last character is the check value; weights 2 to 7 run leftwards from the digit
		''' before it and then repeat. Example "1236": 3*2 + 2*3 + 1*4 = 16, 16 Mod 11 = 5, 11 - 5 =
		''' 6, matching the last digit.
		''' </summary>
		Private Shared Function CheckMod11(ByVal sValue As String) As Boolean

			Dim Len As Integer
			Dim Quersumme As Integer
			Len = sValue.Length
			Dim mult As String = "234567"
			Quersumme = 0

			Dim multind As Integer = 0
			Dim i As Integer
			For i = Len - 2 To 0 Step -1
				Quersumme += CInt(sValue.Substring(i, 1)) * CInt(mult.Substring(multind, 1))
				multind += 1
				If multind > 5 Then
					multind = 0
				End If
			Next

			' A remainder of 0 gives check digit 0.
			Dim KontrollZiffer As Integer = 11 - (Quersumme Mod 11)
			If KontrollZiffer = 11 Then KontrollZiffer = 0
			If KontrollZiffer = 10 Then
				If sValue.Substring(Len - 1, 1) = "-" Then
					Return True
				Else
					Return False
				End If
			Else
				If KontrollZiffer = CInt(sValue.Substring(Len - 1, 1)) Then
					Return True
				Else
					Return False
				End If

			End If

		End Function

		''' <summary>
		''' From the digit before the last, leftwards, digits are weighted 2, 1, 2, ...; a product
		''' over 9 adds its digit sum, which Faktor - 10 + 1 gives for 10 to 18. Example "1230": 6 +
		''' 2 + 2 = 10, so the check digit is 0, matching.
		''' </summary>
		Private Shared Function CheckMod10(ByVal sValue As String) As Boolean

			Dim Prod As String = "21"
			Dim Uebertrag As Integer = 0
			Dim pind As Integer = 0
			Dim Len As Integer = sValue.Length
			For i As Integer = Len - 2 To 0 Step -1
				Dim Faktor As Integer = CInt(sValue.Substring(i, 1)) * CInt(Prod.Substring(pind, 1))

				If Faktor > 9 Then
					Uebertrag += ((Faktor - 10) + 1)
				Else
					Uebertrag += Faktor
				End If
				pind += 1
				If pind > 1 Then pind = 0
			Next


			Dim Kontrolle As Integer = 10 - (Uebertrag Mod 10)
			If Kontrolle = 10 Then
				Kontrolle = 0
			End If
			If Kontrolle = CInt(sValue.Substring(Len - 1, 1)) Then
				Return True
			Else
				Return False
			End If

		End Function

		Private Shared Function CalculateSum(ByVal BaseNumber As String, ByVal Weights() As Integer) As Integer

			Dim Digits() As Char = BaseNumber.ToArray()
			Dim Sum As Integer = 0
			For i As Integer = 0 To Weights.Length - 1
				Sum += Convert.ToInt32(Digits(i).ToString) * Weights(i)
			Next
			Return Sum

		End Function

		''' <summary>
		''' A remainder r other than 0 gives 11 - r, so r = 1 yields 10, which the NZ check retries
		''' with its second weight set.
		''' </summary>
		Private Shared Function CalculateCheckDigit(ByVal BaseNumber As String, ByVal Weights() As Integer) As Integer

			Dim Sum As Integer = CalculateSum(BaseNumber, Weights)
			Dim Remainder As Integer = Sum Mod 11
			If Remainder <> 0 Then
				Remainder = 11 - Remainder
			End If
			Return Remainder

		End Function

#End Region

    End Class

    Class CCheckEAN

        ''' <summary>
        ''' True for 13 characters whose first twelve digits, weighted alternately 1 and 3, give the
        ''' last digit as (10 - sum Mod 10) Mod 10. Example "4000000000006": sum 4, check 6, so
        ''' True.
        ''' </summary>
        Public Function CandidateCheckFunc(ByVal value As String) As Boolean
            '/ <summary>
            '/ Not OK: == Box Check!
            '/ OK: == valid GTIN, tested by Modulus 10 + Multiplikator 1 | 3
            '/ </summary>

            CandidateCheckFunc = False

            'Test ob Text Länge = 13
            If (Len(value) = 13) Then
                '-  Check Modulus 10
                Dim Faktor() As Integer = New Integer() {1, 3, 1, 3, 1, 3, 1, 3, 1, 3, 1, 3}
                Dim checksum As Integer
                Dim z As Integer


                For z = 1 To 12
                    checksum += CInt(Val(Mid$(value, z, 1))) * Faktor(z - 1)
                Next
                Dim modulus As Integer
                modulus = 10 - (checksum Mod 10)

                If modulus = 10 Then
                    modulus = 0
                End If

                If modulus = Val(Right$(value, 1)) Then
                    CandidateCheckFunc = True
                End If
            End If

        End Function

        Public Sub CandidateCheckEvent(ByVal sender As Object, ByVal eventargs As Zendelor.AddIn.DContext.CandidateCheckArgs)

            eventargs.Result = CandidateCheckFunc(eventargs.Candidate)

        End Sub

        ''' <summary>
        ''' Shadows the Visual Basic Val in this class: empty text or text CDbl cannot convert gives
        ''' 0, so a non-digit character counts as 0.
        ''' </summary>
        Private Function Val(ByVal expr As String) As Double

            Try
                If expr = "" Then Return 0.0

                Try
                    Return CDbl(expr)
                Catch ex As Exception
                    Return 0
                End Try

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try

        End Function


    End Class
End Namespace
