' Looks up named regions in a RegionsDictionary or a RID result, checks their type and returns the
' field or table with its text or numeric value. The string overload of Region_GetRegionAndValue
' does the lookup for the field variants. The decimal overload and the field overload of
' Region_GetRegion call it, so they share its logging and the messages it adds to Msg. Misses are
' reported in three ways: False with text added to Msg, Nothing from the Result_ functions, or an
' exception from Regions_GetArrayRegion.
Imports Zendelor.Scripting.Interop
Imports Zendelor.DRID.Interop
Imports Zendelor.AddIn
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Zendelor.DCore.Interop
Namespace SPAP
Module modValidation

    ''' <summary>
    ''' gets a region by region name
    ''' </summary>
    ''' <param name="CallingFkt">used for debugging to find out which function called the more global one</param>
    ''' <param name="Regions">array to region objects</param>
    ''' <param name="RegionName">region to be surched</param>
    ''' <param name="Region">object to which region is assigned to</param>
    ''' <param name="Msg">string to fill out all error messages of critical regions</param>
    ''' <returns>true only if region was found and value is assigned</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function Region_GetRegionAndValue(ByVal CallingFkt As String, ByVal Regions As RegionsDictionary, ByVal RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Field, _
                                             ByRef Value As String, ByRef Msg As String) As Boolean
        Dim bSuccess As Boolean = True
        Dim aRegion As Zendelor.AddIn.DRID.Region

        Try
            If Regions.ContainsKey(RegionName) Then
                aRegion = Regions.Item(RegionName)
                ' Only field regions are accepted. A table or other type returns False with a type
                ' message, and Region and Value are reset so the caller never keeps results from
                ' an earlier call.
                If aRegion.RegionType = Zendelor.AddIn.DRID.ERegionType.eField Then

                    Region = aRegion.ToField

                    Value = Region.Value.Text

                    Return True
                Else
                    log_debug(CallingFkt, "Region_GetRegionAndValue::Region type not correct " & RegionName)
                    ' Msg is appended to and never replaced, so one string can pass through
                    ' several lookups and collect every problem; this entry has no leading
                    ' separator.
                    Msg = Msg & "Region type not correct " & RegionName
                    Region = Nothing
                    Value = ""
                    Return False
                End If
            Else
                ' region is not found -> didn't matter if it's mandatory or not empty report should be printed once as error
                If RegionName <> "" Then
                    If bSuccess Then
                        log_debug(CallingFkt, "Region_GetRegionAndValue::Unknown region with name " & RegionName)
                    End If
                Else
                    log2Log(CallingFkt, "Region_GetRegionAndValue::Unknown region with name " & RegionName, SupportLogEventType.NoiseEvent)
                End If

                Msg = Msg & " " & CallingFkt & " Region_GetRegionAndValue::Unknown region with name " & RegionName
                Region = Nothing
                Value = ""
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function Region_GetRegionAndValue(ByVal Callingfname As String, ByVal Regions As RegionsDictionary, ByVal RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Field, _
                                           ByRef Value As Decimal, ByRef Msg As String, _
                                           ByVal InputDecimalFormat As Boolean, _
                                           Optional ByVal MustExists As Boolean = True) As Boolean
        ' get region by name
        ' safe decimal value of field in value
        ' if amount correct, otherwise value = 0, Msg= error
        ' if field is smaller then delete, value = 0, Msg = nothing

        Try
            Dim DV As String = ""  ' decimal value string
            ' zuerst Feldwert prüfen 
            If (Region_GetRegionAndValue(Callingfname, Regions, RegionName, Region, DV, Msg)) Then
                'Amount is set
                If Len(DV) > 0 Then
                    ' Region is cast to Region to read State, and the text is converted only when
                    ' the state is eWork or higher. Below that, the text is ignored and 0 is
                    ' returned with True.
                    If CType(Region, Zendelor.AddIn.DRID.Region).State >= Zendelor.AddIn.DRID.EAnnotationState.eWork Then
' if ammount is set and ok
                        If InputDecimalFormat Then
                            ' InputDecimalFormat chooses the conversion: VariantFromDecimal when
                            ' True, VariantFromAmount when False.
                            Value = CoreApplication.Utilities.VariantFromDecimal(DV)
                        Else
                            Value = CoreApplication.Utilities.VariantFromAmount(DV)
                        End If
                        Return True
                    Else
                        Value = 0
                        Return True
                    End If

                Else
                    ' Empty text counts as success with 0, so the return value alone does not tell
                    ' an empty field from a zero amount.
                    Value = 0
                    Return True
                End If
            Else
                ' Reached for a missing or wrong-type region: Value is 0 and MustExists decides
                ' the result. With MustExists False, a missing region returns True, but Msg still
                ' holds the unknown-region text added by the string overload.
                Value = 0
                If MustExists Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Table lookup. A missing name returns False without touching Region or Msg; only a region of
    ''' another type is logged, reported in Msg and set to Nothing.
    ''' </summary>
    Friend Function Region_GetRegion(ByVal Regions As RegionsDictionary, ByVal RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Table, ByRef Msg As String) As Boolean
        Try

            If Regions.ContainsKey(RegionName) Then
                Dim aRegion As Zendelor.AddIn.DRID.Region
                aRegion = Regions.Item(RegionName)
                If aRegion.RegionType = Zendelor.AddIn.DRID.ERegionType.eTable Then
                    Region = aRegion.ToTable


                    Return True
                Else
                    log_debug("Region_GetRegionAndValue", "Unknown region with name " & RegionName)
                    Msg = Msg & " Unknown region with name " & RegionName
                    Region = Nothing
                    Return False
                End If
            Else
                Return False
            End If


        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Field lookup that throws away the text; log and Msg entries name "Region_GetRegion" as the
    ''' caller.
    ''' </summary>
    Friend Function Region_GetRegion(ByVal Regions As RegionsDictionary, ByVal RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Field, ByRef Msg As String) As Boolean
        Try
            Dim Value As String = ""
            Return Region_GetRegionAndValue("Region_GetRegion", Regions, RegionName, Region, Value, Msg)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the named region's fields as an array via GetFieldArray. A missing name is logged
    ''' and then thrown, and the catch below wraps it again, so the caller gets an
    ''' ApplicationException whose InnerException carries the unknown-name message.
    ''' </summary>
    Friend Function Regions_GetArrayRegion(ByVal Regions As RegionsDictionary, ByVal region_name As String) As Zendelor.AddIn.DRID.Field()
        Try
            If Regions.ContainsKey(region_name) Then
                Return Regions.GetFieldArray(region_name)
            Else
                ' LogItEveryTime is False, so this reaches the core log only while
                ' BoosterDebugModus is on.
                LogMessage("Regions_GetArrayRegion", region_name & " nicht vorhanden", False, DCore.ELogMsgCategory.eDebug)
                Throw New System.ApplicationException(region_name & " is unkown")
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works on a RID result instead of a RegionsDictionary: existence is checked with ItemExists,
    ''' and a missing name returns Nothing, which callers must test before use.
    ''' </summary>
    Public Function Result_GetRegion_ITable(ByVal result As Zendelor.AddIn.DRID.RID, ByVal region_name As String) As Zendelor.AddIn.DRID.Table
        Try
            If result.Regions.ItemExists(region_name) Then
                Return result.Regions(region_name).ToTable
            Else
                LogMessage("Result_GetRegion", region_name & " nicht vorhanden", False, DCore.ELogMsgCategory.eDebug)
                Return Nothing
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Field counterpart of Result_GetRegion_ITable; both log a miss under the same name
    ''' "Result_GetRegion".
    ''' </summary>
    Public Function Result_GetRegion_IField(ByVal result As Zendelor.AddIn.DRID.RID, ByVal region_name As String) As Zendelor.AddIn.DRID.Field
        Try
            If result.Regions.ItemExists(region_name) Then
                Return result.Regions(region_name).ToField
            Else
                LogMessage("Result_GetRegion", region_name & " nicht vorhanden", False, DCore.ELogMsgCategory.eDebug)
                Return Nothing
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

End Module
End Namespace
