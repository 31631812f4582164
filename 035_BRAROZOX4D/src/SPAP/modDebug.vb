' Sends diagnostic output from the SPAP code to two sinks, the core application log and the
' support log, each gated by global switches, and keeps simple timing statistics per name. Bits of
' gDebug decide what reaches the core log: bit 1 for log_debug and log_p_debug, bit 2 for the "2"
' variants and bit 4 for the tPerf timers. Once bit 4 is set, tPerfInit must run before
' tPerfStart, tPerfStop or tPerfReport, because only it creates dcPerfs. Formatting helpers turn
' strings, values and row boxes into single-line log text.
Imports Zendelor.Scripting.Interop
Imports Zendelor.DCore.Interop

Namespace SPAP
Module modDebug
    ''' <summary>
    ''' Passed as the third core log argument by the log_ routines, where LogMessage passes
    ''' VersionString instead.
    ''' </summary>
    Private Const DebugLogStr As String = "ConText AP"

    ''' <summary>
    ''' Bit flags tested with And: 1 enables ordinary debug output, 2 the second debug level and 4
    ''' the performance timers, so a value of 5 enables debug output and timing but not level 2.
    ''' </summary>
    Public gDebug As Integer
    Public dcPerfs As CDictionary(Of String, Reporttype)

    ''' <summary>
    ''' Accumulated timing for one name. Because this is a structure, a copy read from dcPerfs has
    ''' to be written back with Item(func) = rep for any change to stick.
    ''' </summary>
    Structure Reporttype
        Dim Calls As Integer  ' number of calls
        Dim Milliseconds As Double   ' number of milliseconds
        Dim IsStarted As Boolean  ' is started
        Dim StartTime As Double   ' start time
    End Structure

    ''' <summary>
    ''' Writes to the core log only when BoosterDebugModus is on or the caller passes
    ''' LogItEveryTime. Separately, it writes to the support log when gSupportLogBooster is set, so
    ''' one call can reach both logs, either one or neither.
    ''' </summary>
    Friend Sub LogMessage(ByVal fname As String, ByVal msg As String, Optional ByVal LogItEveryTime As Boolean = False, Optional ByVal LogType As Zendelor.AddIn.DCore.ELogMsgCategory = Zendelor.AddIn.DCore.ELogMsgCategory.eDebug)
        Try
            If BoosterDebugModus Or LogItEveryTime Then
                App.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, LogType, VersionString, fname, msg, Nothing)
            End If
            If gSupportLogBooster Then
                Dim SLType As New SupportLogEventType
                ' Maps the core log category to a support log event type; any category other than
                ' error, info or debug is recorded as an info event.
                Select Case LogType
                    Case Zendelor.AddIn.DCore.ELogMsgCategory.eError
                        SLType = SupportLogEventType.ErrorEvent
                    Case Zendelor.AddIn.DCore.ELogMsgCategory.eInfo
                        SLType = SupportLogEventType.InfoEvent
                    Case Zendelor.AddIn.DCore.ELogMsgCategory.eDebug
                        SLType = SupportLogEventType.DebugEvent
                    Case Else
                        SLType = SupportLogEventType.InfoEvent
                End Select
                Support.Log.Add(SLType, "Booster", fname, msg)
            End If
        Catch ex As Exception
            ' A failure is rethrown as an ApplicationException with the original as
            ' InnerException, and the stack trace is added to the message when the caught
            ' exception has its own inner one. Every routine in this module ends with this
            ' pattern.
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Error entries always go to the core log; the support log copy depends only on
    ''' gSupportLogAccPay, not on gDebug.
    ''' </summary>
    Public Sub log_error(ByVal FunctionName As String, ByVal msg As String)
        Try
            CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eError, _
                                DebugLogStr, FunctionName, msg, Nothing)
            If gSupportLogAccPay Then
                Support.Log.Add(SupportLogEventType.ErrorEvent, "Ctx_App", FunctionName, msg)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    Public Sub log_debug(ByVal FunctionName As String, ByVal msg As String)
        Try
            ' The core log copy needs bit 1 of gDebug, but the support log copy below is written
            ' whenever gSupportLogAccPay is set, even with gDebug = 0.
            If (gDebug And 1) = 1 Then
            CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eDebug, _
                                DebugLogStr, FunctionName, msg, Nothing)
                End If
            If gSupportLogAccPay Then
                Support.Log.Add(SupportLogEventType.DebugEvent, "Ctx_App", FunctionName, msg)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an info entry to the core log with no condition and never writes to the support log.
    ''' </summary>
    Public Sub CoreLog_version(ByVal FunctionName As String, ByVal msg As String)
        Try
            CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eInfo, _
                                DebugLogStr, FunctionName, msg, Nothing)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes only to the support log, and only when gSupportLogAccPay or
    ''' gSupportLogCreditorSettings is set; entries default to noise level.
    ''' </summary>
    Public Sub log2Log(ByVal FunctionName As String, ByVal msg As String, Optional ByVal EventType As SupportLogEventType = SupportLogEventType.NoiseEvent)

        Try
            If gSupportLogAccPay Or gSupportLogCreditorSettings Then
                Support.Log.Add(EventType, "Ctx_App", FunctionName, msg)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Array form: writes one support log entry per element in array order, all with the same
    ''' function name and event type; an empty array writes nothing.
    ''' </summary>
    Public Sub log2Log(ByVal FunctionName As String, ByVal msg As String(), Optional ByVal EventType As SupportLogEventType = SupportLogEventType.NoiseEvent)

        Try
            If gSupportLogAccPay Or gSupportLogCreditorSettings Then
                For Each msgitem As String In msg
                    Support.Log.Add(EventType, "Ctx_App", FunctionName, msgitem)
                Next
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Output needs both bit 1 of gDebug and bOutput True, and unlike log_debug it never writes a
    ''' support log copy.
    ''' </summary>
    Public Sub log_p_debug(ByVal bOutput As Boolean, ByVal FunctionName As String, ByVal msg As String)
        Try
            If ((gDebug And 1) = 1) And bOutput Then
                CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eDebug, _
                                    DebugLogStr, FunctionName, msg, Nothing)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Needs bit 2 of gDebug and writes only to the core log, so gDebug = 1 alone suppresses it.
    ''' </summary>
    Public Sub log_debug2(ByVal FunctionName As String, ByVal msg As String)
        Try
            If (gDebug And 2) = 2 Then
            CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eDebug, _
                                DebugLogStr, FunctionName, msg, Nothing)
                End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    Public Sub log_p_debug2(ByVal bOutput As Boolean, ByVal FunctionName As String, ByVal msg As String)
        Try
            If ((gDebug And 2) = 2) And bOutput Then
                CoreApplication.LogMessage(Zendelor.AddIn.DCore.ELogMsgSource.eScript2, Zendelor.AddIn.DCore.ELogMsgCategory.eDebug, _
                                    DebugLogStr, FunctionName, msg, Nothing)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Creates dcPerfs on first use and otherwise empties it, so calling it again restarts all
    ''' timing from zero.
    ''' </summary>
    Public Sub tPerfInit()
        Try
            If (dcPerfs Is Nothing) Then dcPerfs = New CDictionary(Of String, Reporttype)
            dcPerfs.Clear()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Entries that were started but never stopped have Calls = 0 and are skipped, which also avoids
    ''' dividing by zero. For example, Calls = 4 and Milliseconds = 2000 reports "4 calls, 2 secs, 500 ms/call".
    ''' </summary>
    Public Sub tPerfReport()
        Try
            ' The report goes out through log_debug, so lines reach the core log only if bit 1 is
            ' also set; with gDebug = 4 alone they appear only in the support log, and only when
            ' gSupportLogAccPay is set.
            If (gDebug And 4) <> 4 Then Exit Sub
            Dim func As String
            For Each func In dcPerfs.Keys
                Dim act As Reporttype = dcPerfs.Item(func)
                If (act.Calls > 0) Then
                    log_debug("PerfReport", func & ": " & act.Calls & " calls, " & _
                        act.Milliseconds / 1000 & " secs, " & act.Milliseconds / act.Calls & " ms/call")
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub tPerfStart(ByVal func As String)
        Try
            If (gDebug And 4) <> 4 Then Exit Sub
            Dim rep As Reporttype

            ' A name seen for the first time is stored already running, with Calls at 0 until its
            ' first tPerfStop.
            If Not dcPerfs.ContainsKey(func) Then
                rep.Calls = 0
                rep.Milliseconds = 0
                rep.IsStarted = True
                rep.StartTime = CoreApplication.Utilities.GetTimerTick()
                dcPerfs.Add(func, rep)
                Return
            End If

            rep = dcPerfs.Item(func)
            ' A second start before a stop is ignored and keeps the earlier StartTime, so repeated
            ' starts of one name are timed from the first start to the next stop.
            If rep.IsStarted Then
                Return
            End If
            rep.IsStarted = True
            rep.StartTime = CoreApplication.Utilities.GetTimerTick()
            dcPerfs.Item(func) = rep
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub tPerfStop(ByVal func As String)
        Try
            If (gDebug And 4) <> 4 Then Exit Sub

            ' Stopping a name that was never started, or stopping it twice, does nothing and
            ' leaves Calls unchanged.
            If Not dcPerfs.ContainsKey(func) Then
                Return
            End If
            Dim rep As Reporttype = dcPerfs.Item(func)
            If rep.IsStarted = False Then
                Return
            End If
            rep.IsStarted = False
            rep.Calls = rep.Calls + 1

            Dim tmp As Double = CoreApplication.Utilities.GetTimerTick()
            ' The elapsed time since StartTime is added to Milliseconds, and each completed start/stop pair raises
            ' Calls by one.
            tmp = CoreApplication.Utilities.TimerTickDiff(tmp, rep.StartTime)
            rep.Milliseconds = rep.Milliseconds + tmp
            dcPerfs.Item(func) = rep
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each character with code below 32, above 126 or equal to 63 ('?') with a space, so
    ''' the length stays the same: "A?b" followed by a tab gives "A b ". Nothing or an empty string
    ''' gives "".
    ''' </summary>
    Public Function Printable(ByVal Str As String) As String
        Try
            Dim i As Integer
            Printable = ""
            For i = 1 To Len(Str)
                If Asc(Mid$(Str, i, 1)) < 32 Or Asc(Mid$(Str, i, 1)) > 126 Or Asc(Mid$(Str, i, 1)) = 63 Then
                    Printable = Printable & " "
                Else
                    Printable = Printable & Mid$(Str, i, 1)
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Produces a leading space, the quoted text, then the box as left,top,right,bottom and the
    ''' sheet index. Text "12.50" in box 10,20,60,30 on sheet 0 gives " ('12.50';10,20,60,30;0)".
    ''' </summary>
    Public Function PrintIValue(ByVal val As Zendelor.AddIn.DRID.Value) As String
        Try
            Return " ('" & val.Text & "';" & _
                    val.BoundingBox.Left & "," & val.BoundingBox.Top & "," & _
                    val.BoundingBox.Right & "," & val.BoundingBox.Bottom & ";" & _
                    val.SheetIndex & ")"
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same layout as PrintIValue but without text: a row box 5,40,500,52 on sheet 1 gives "
    ''' (5,40,500,52;1)".
    ''' </summary>
    Public Function PrintRowBBox(ByVal row As Zendelor.AddIn.DRID.Row) As String
        Try
            Return " (" & _
                        row.BoundingBox.Left & "," & row.BoundingBox.Top & "," & _
                        row.BoundingBox.Right & "," & row.BoundingBox.Bottom & ";" & _
                        row.SheetIndex & ")"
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
