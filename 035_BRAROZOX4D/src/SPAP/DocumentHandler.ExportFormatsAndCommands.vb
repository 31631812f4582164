' Converts invoice field text into fixed export formats, adds configured key/value fields to the
' output result, and fills position and full-text fields with text peeked from the document
' sheets. The formatting routines rewrite Field.Value.Text in place. They raise error 8 with
' source "Export" on malformed or over-long input, so callers must handle that error. The two fill
' routines read regions through gBooster.PeekFields and write into a named target field. The
' public entry points serialize the whole SuperDoc to an XML string for the client and hand
' commands to a new IDRCommand.
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.Script
Imports Zendelor.AddIn.LibDGraph2
Imports BRAROZO.X4D.DOCText
Imports BRAROZO.X4D.SPAP.AccPayGlobals

Namespace SPAP
Partial Class DocumentHandler
    Private Enum EFieldFormat
        None = 0
        SAPBool = 1
        SAPCreditorId = 2
        SAPCurrency = 3
        SAPDate = 4
        SAPTax = 5
        SAPQuantity = 6
    End Enum

    ''' <summary>
    ''' Builds "DD.MM.YYYY HH:MM:SS" from local time, padding every part except the year to two
    ''' characters, so day 5, month 3, hour 9, minute 7 and second 3 give "05.03.&lt;year&gt;
    ''' 09:07:03".
    ''' </summary>
    Private Function ExportFormat_ExpDateTime() As String
        ' Now is read once so that all six parts come from the same instant and cannot mix two
        ' clock readings.
        Dim currentTime As Date = Now
        ExportFormat_ExpDateTime = _
            ExportLeftPad(CStr(DateAndTime.Day(currentTime)), "0", 2) & "." & _
            ExportLeftPad(CStr(Month(currentTime)), "0", 2) & "." & _
            CStr(Year(currentTime)) & " " & _
            ExportLeftPad(CStr(Hour(currentTime)), "0", 2) & ":" & _
            ExportLeftPad(CStr(Minute(currentTime)), "0", 2) & ":" & _
            ExportLeftPad(CStr(Second(currentTime)), "0", 2)
    End Function

    ''' <summary>
    ''' Normalizes an amount to "[sign]integer.dd". Empty text becomes "0.00". Otherwise the sign is
    ''' kept aside, the digits are split by SplitDecimal, leading zeros are trimmed, and the result
    ''' is rounded to two decimals.
    ''' </summary>
    Private Sub ExportFormat_SAP_CURRENCY(ByVal Field As Field)
        Dim sign As String = ""
        Dim IntVal As String
        Dim DecVal As String
        Dim Value As String = Field.Value.Text
        Dim ec As String
        If Value = "" Then
            Field.Value.Text = "0.00"
        Else
            If Left(Value, 1) = "-" Or Left(Value, 1) = "+" Then
                sign = Left(Value, 1)
                Value = Mid(Value, 2)
            End If
            ' SplitDecimal receives the text after any sign has been removed, so "-+5" reaches it
            ' as "+5".
            If Not CoreApplication.Utilities.SplitDecimal(Value, IntVal, DecVal) Then Err.Raise(8, "Export", "wrong format in " & Field.Name, Nothing, Nothing)
            ' Trimming stops at one digit, so "000" becomes "0" and not an empty string.
            While Len(IntVal) > 1 And Left(IntVal, 1) = "0"
                IntVal = Mid(IntVal, 2)
            End While
            If Len(DecVal) > 2 Then
                ' The third decimal decides the rounding. Digits 6 to 9 round up, and 5 or less
                ' truncates. For example, "12.346" gives "12.35" and "12.345" gives "12.34".
                ec = Mid(DecVal, 3, 1)
                Select Case ec
                    Case "9", "8", "7", "6"
                        DecVal = CStr(CInt(Left(DecVal, 2)) + 1)
                        ' A carry out of the decimals moves into the integer part. For example,
                        ' "12.996" becomes 99+1=100, so DecVal becomes "00" and IntVal becomes
                        ' "13", giving "13.00". A result that loses its leading zero, such as
                        ' "0.056" giving 5+1=6, is padded back to "06".
                        If Len(DecVal) > 2 Then
                            DecVal = Right(DecVal, 2)
                            IntVal = CStr(Val(IntVal) + 1)
                        ElseIf Len(DecVal) < 2 Then
                            DecVal = "0" & DecVal
                        End If
                    Case Else
                        DecVal = Left(DecVal, 2)
                End Select
            End If
            ' One decimal digit or none is padded on the right, so "7" becomes "70" and an empty
            ' part becomes "00".
            If Len(DecVal) < 2 Then
                DecVal = Left(DecVal & "00", 2)
            End If
            Value = sign & IntVal
            ' The length limit includes the sign, so "-1234567890" (11 characters) raises while
            ' "1234567890" passes.
            If Len(Value) > 10 Then Err.Raise(8, "Export", "Currency number too long", Nothing, Nothing)
            Field.Value.Text = Value & "." & DecVal
        End If
    End Sub

    Private Sub ExportFormat_SAP_TAX(ByVal Field As Field)
        Dim Value As String = Field.Value.Text
        ' Empty tax text becomes "00.00". Any other text is only left-padded with "0" to five
        ' characters, for example "7.5" becomes "007.5", and its digits are not checked.
        If Len(Value) = 0 Then Value = "00.00"
        Value = ExportLeftPad(Value, "0", 5)
        Field.Value.Text = Value
    End Sub

    ''' <summary>
    ''' Writes quantity information in the correct format for SAP
    ''' </summary>
    ''' <param name="Field">Region to be formated</param>
    Private Sub ExportFormat_SAP_QUANTITY(ByVal Field As Field)
        ' Formats a quantity like the currency routine, but rounds to
        ' Globals.SPAP.Config.gl_ExportSAPDecimals places instead of two.
        Dim sign As String = ""
        Dim IntVal As String
        Dim DecVal As String
        Dim Value As String
        Dim ec As String
        ' Commas are turned into dots and written back into the field before parsing, so "1,5" is
        ' accepted and the field keeps the dot form even if a later step raises.
        Field.Value.Text = Field.Value.Text.Replace(",", ".")
        Value = Field.Value.Text
        If Value = "" Then
            Field.Value.Text = "0.00"
        Else
            If Left(Value, 1) = "-" Or Left(Value, 1) = "+" Then
                sign = Left(Value, 1)
                Value = Mid(Value, 2)
            End If
            If Not CoreApplication.Utilities.SplitDecimal(Value, IntVal, DecVal) Then Err.Raise(8, "Export", "wrong format in " & Field.Name, Nothing, Nothing)
            While Len(IntVal) > 1 And Left(IntVal, 1) = "0"
                IntVal = Mid(IntVal, 2)
            End While
            If Len(DecVal) > Globals.SPAP.Config.gl_ExportSAPDecimals Then
                ' The digit just after the configured number of decimals decides the rounding.
                ' With 3 decimals, "1.2346" gives "1.235" and "1.9996" carries over to "2.000".
                ec = Mid(DecVal, Globals.SPAP.Config.gl_ExportSAPDecimals + 1, 1)
                Select Case ec
                    Case "9", "8", "7", "6"
                        DecVal = CStr(CInt(Left(DecVal, Globals.SPAP.Config.gl_ExportSAPDecimals)) + 1)
                        If Len(DecVal) > Globals.SPAP.Config.gl_ExportSAPDecimals Then
                            DecVal = Right(DecVal, Globals.SPAP.Config.gl_ExportSAPDecimals)
                            IntVal = CStr(Val(IntVal) + 1)
                        ElseIf Len(DecVal) < Globals.SPAP.Config.gl_ExportSAPDecimals Then
                            ' Restores the leading zeros lost by CInt. With 3 decimals, "1.0046"
                            ' becomes 4+1=5, which is padded to "005".
                            DecVal = New String("0"c, Globals.SPAP.Config.gl_ExportSAPDecimals - Len(DecVal)) & DecVal
                        End If
                    Case Else
                        DecVal = Left(DecVal, Globals.SPAP.Config.gl_ExportSAPDecimals)
                End Select
            End If
            ' Padding here only guarantees two decimals and not the configured count, so with 3
            ' decimals "1.5" comes out as "1.50".
            If Len(DecVal) < 2 Then
                DecVal = Left(DecVal & "00", 2)
            End If
            Value = sign & IntVal
            If Len(Value) > 10 Then Err.Raise(8, "Export", "Quantity number too long", Nothing, Nothing)
            Field.Value.Text = Value & "." & DecVal
        End If
    End Sub

    ''' <summary>
    ''' Reads the document-model property "KeyValue" as "key;value;key;value" and creates one text
    ''' field per pair in ResultOut. For example, "A;1;B;2" adds field A with "1" and field B with
    ''' "2".
    ''' </summary>
    Private Sub ExportAddKeyValue(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal ResultOut As RID)
        Dim token As String

        token = gSPCore.LoadDocModelProperty(SuperDoc, "KeyValue", "")
        If token <> "" Then
            ' Text without any ";" cannot form a pair and is skipped without error.
            If InStr(token, ";") > 0 Then
                Dim tArr() As String
                tArr = Split(token, ";")
                ' An odd number of parts raises, so a trailing separator as in "A;1;" (three
                ' parts) is rejected.
                If (UBound(tArr) + 1) Mod 2 = 0 Then
                    For i As Integer = LBound(tArr) To UBound(tArr) Step 2
                        If ResultOut.Regions.ItemExists(tArr(i)) = False Then
                            With ResultOut.Regions.Create(tArr(i), Zendelor.AddIn.DRID.ERegionType.EField).ToField
                                .Value.Text = tArr(i + 1)
                            End With
                        Else
                            ' Fields created for earlier pairs stay in ResultOut when a later key
                            ' already exists.
                            Err.Raise(8, "Export", "KeyValue tries to overwrite exsisting key " & token, Nothing, Nothing)
                        End If
                    Next i
                Else
                    Err.Raise(8, "Export", "KeyValue is not correct formated, splitted string is modulo 2 <> 0 " & token, Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills a row's target field with the text found on the row's horizontal band of its sheet.
    ''' Rows without a bounding box, or on a sheet index that ResultIn does not have, are left
    ''' unchanged.
    ''' </summary>
    Private Sub ExportPosFillText(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal Row As Row, ByVal TargetRegionName As String)
        If Row.BoundingBox.IsEmpty Then Exit Sub

        Dim sheetIndex As Integer = Row.SheetIndex

        If ResultIn.Sheets.Count <= sheetIndex Then Exit Sub

        ' Builds a separate RID holding one field whose alternatives copy every field value of the
        ' row. That field is passed to PeekFields as its final argument.
        Dim a1 As RID = DXBooster.ObjectFactory.CreateRID
        Dim afl As Field = a1.Regions.Create("NegativList", Zendelor.AddIn.DRID.ERegionType.EField).ToField
        Dim aflreg As Zendelor.AddIn.DRID.Region
        Dim flreg As Field
        Dim fav As Value

        For Each aflreg In Row.Regions
            If aflreg.RegionType = Zendelor.AddIn.DRID.ERegionType.EField Then
                flreg = aflreg.ToField
                fav = afl.Alternatives.Create(-1)
                fav.AssignEx(flreg.Value)
            End If
        Next

        Dim tf As Field
        ' The search band reaches 5 units above the row's top and 5 below its bottom, across x
        ' from 0 to 10000.
        tf = gBooster.PeekFields(SuperDoc, sheetIndex, Zendelor.AddIn.DCID.ERegionType.EField, 0, Row.BoundingBox.Top - 5, 10000, Row.BoundingBox.Bottom + 5, " ", False, True, afl)

        If tf IsNot Nothing Then
            If Row.Regions.ItemExists(TargetRegionName) Then

                Dim TargetRegion As Field = Row.Regions.Item(TargetRegionName).ToField
                Dim i As Integer
                ' The target takes the peeked field's region data and its sheet index and side,
                ' then its text is rebuilt from the alternatives.
                TargetRegion.Assign(tf)
                TargetRegion.SheetIndex = tf.SheetIndex
                TargetRegion.SheetSide = tf.SheetSide
                TargetRegion.Value.Text = ""
                If tf.Alternatives.Count > 0 Then
                    For i = 0 To tf.Alternatives.Count - 1
                        ' Each alternative is prefixed with a space, so alternatives "a" and "b"
                        ' give " a b".
                        TargetRegion.Value.Text = TargetRegion.Value.Text & " " & tf.Alternatives(i).Text
                    Next
                End If
                ' The check ignores case, while Replace acts only on the exact text "<\TEXT>".
                If InStr(UCase(TargetRegion.Value.Text), "<\TEXT>") > 0 Then
                    TargetRegion.Value.Text = TargetRegion.Value.Text.Replace("<\TEXT>", "-TEXT")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fill in fulltext (=positiontext)
    ''' </summary>
    Private Sub ExportFillFullText(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal ResultOut As RID, ByVal TargetRegionName As String)
        ' Appends the text of every sheet's ERid regions, peeked over 0..10000 on both axes, to
        ' the existing target text with a CRLF before each alternative. Any exception is
        ' swallowed, leaving whatever was appended so far.
        Try
            If ResultOut.Regions.ItemExists(TargetRegionName) Then
                Dim TargetRegion As Field = ResultOut.Regions.Item(TargetRegionName).ToField
                Dim i As Integer
                For Each sheet As Zendelor.AddIn.DRID.Sheet In ResultIn.Sheets
                    Dim tf As Field
                    tf = gBooster.PeekFields(SuperDoc, sheet.Index, Zendelor.AddIn.DCID.ERegionType.ERid, 0, 0, 10000, 10000, " ", False, True, Nothing)
                    If tf IsNot Nothing Then
                        If tf.Alternatives.Count > 0 Then
                            For i = 0 To tf.Alternatives.Count - 1
                                TargetRegion.Value.Text = TargetRegion.Value.Text & vbCrLf & tf.Alternatives(i).Text
                            Next
                        End If
                    End If
                Next

                If InStr(UCase(TargetRegion.Value.Text), "<\TEXT>") > 0 Then
                    TargetRegion.Value.Text = TargetRegion.Value.Text.Replace("<\TEXT>", "-TEXT")
                End If
            End If
        Catch ex As Exception
            'Do nothing ... 
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the SuperDoc through CoreApplication.SerializeDocument into formatted XML and
    ''' returns it as a string decoded from the UTF-8 buffer.
    ''' </summary>
    Public Function OnPrepareParamClientOut(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc) As String
        modDebug.log_debug2("dt_InvoiceWithPositions_OnPrepareParamClientOut", "enter")
        Dim r As RID = SuperDoc.ClassData.ToDocument().Result
        modDebug.log_debug("dt_InvoiceWithPositions_OnPrepareParamClientOut", "doc type " + r.Name + " " + CStr(r.Sheets.Count) + " sheets")

        ' Each entry joins a 0 or 1 prefix to a name and is passed unchanged to SerializeDocument.
        ' UnregisteredProperties appears once with each prefix.
        Dim SerializeList2 As Object() = { _
                                         "1:SPAPDocument", _
                                         "1:Result", _
                                         "1:UnregisteredProperties", _
                                         "0:FScanImage", _
                                         "0:FResult", _
                                         "0:FFingerprint", _
                                         "0:FFreeText", _
                                         "0:FRecoResult", _
                                         "0:SPAPPage", _
                                         "0:UnregisteredProperties" _
                                         }

        modDebug.log_debug("dt_InvoiceWithPositions_OnPrepareParamClientOut", "serialize docs")
        Dim sd As DGraph = CoreApplication.SerializeDocument(SuperDoc, True, SerializeList2)
        sd.WriteFormattedXML = True

        Dim buffer() As Byte = sd.SaveToXMLBuffer
        Dim bufstr As String = CoreApplication.Utilities.UTF8ToString(buffer)

        ' Substring(0, 100) throws if the XML text is shorter than 100 characters.
        modDebug.log_debug2("dt_InvoiceWithPositions_OnPrepareParamClientOut", "docs serialized, buflen=" + buffer.Length.ToString + " xmlStringData=" + bufstr.Substring(0, 100))
        modDebug.log_debug2("dt_InvoiceWithPositions_OnPrepareParamClientOut", "") 'just flush the log_debug buffer
        modDebug.log_debug("dt_InvoiceWithPositions_OnPrepareParamClientOut", "leaving")

        Return bufstr
    End Function

    ''' <summary>
    ''' Each call uses a new IDRCommand and returns its ProcessData result directly, so no command
    ''' state carries over between calls.
    ''' </summary>
    Friend Function OnExecuteCommand(ByVal sCommand As String, ByVal xmlCommandParams As String, ByVal xmlCustomData As String) As String
        Dim cmd As New IDRCommand
        Return cmd.ProcessData(sCommand, xmlCommandParams, xmlCustomData)
    End Function

End Class
End Namespace
