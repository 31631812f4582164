' Writes processing state, error state and the matching message text onto regions, fields and
' tables, and keeps each region's text tag in step through a CRegionTagManager. The Field and
' Table overloads convert with ToRegion and delegate to the Region versions, so the rules for
' which message slot receives the text live in Region_State_Set. When a message is given, its
' pattern is stored on the region; otherwise mCleaner clears it. Every method except the Field
' overload of Region_State_Set wraps a failure in an ApplicationException, so errors from nested
' calls arrive nested.
Namespace SPAP
<CLSCompliant(True)> Friend Class CRegionMessages

    ''' <summary>
    ''' Used only to clear stored patterns when no message is supplied; created once in the
    ''' constructor.
    ''' </summary>
    Private mCleaner As CLanguageTransformer
    ''' <summary>
    ''' Created in the constructor; reads and writes the per-region tag for the transfer and message
    ''' setters.
    ''' </summary>
    Private mTagManager As CRegionTagManager

    ''' <summary>
    ''' Copies all four status properties from Source to Target, then the tag, so Target ends up
    ''' reporting exactly what Source reports.
    ''' </summary>
    Public Sub Region_State_Transfer(ByVal Source As Zendelor.AddIn.DRID.Region, ByVal Target As Zendelor.AddIn.DRID.Region)
        Try
            Target.State = Source.State
            Target.ErrorState = Source.ErrorState
            Target.ErrorDescription = Source.ErrorDescription
            Target.ConstraintMessage = Source.ConstraintMessage

            ' SetRegionTag removes the attribute when given an empty string, so a Source with no
            ' tag leaves Target with none instead of keeping Target's old tag.
            mTagManager.SetRegionTag(Target, mTagManager.GetRegionTag(Source))
        Catch ex As Exception
            ' When the caught exception already has an inner one, its stack trace is appended to
            ' the new message, so the deeper trace survives as text as well as in the chain.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Converts both fields with ToRegion and reuses the Region copy; an error from there is
    ''' already wrapped, so it has an inner exception and is wrapped again with its stack trace
    ''' appended.
    ''' </summary>
    Public Sub Region_State_Transfer(ByVal Source As Zendelor.AddIn.DRID.Field, ByVal Target As Zendelor.AddIn.DRID.Field)
        Try
            Region_State_Transfer(Source.ToRegion, Target.ToRegion)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Picks the message slot from errorState: constraint errors put Message.Text in
    ''' ConstraintMessage, pre-processing, post-processing and OCR errors put it in
    ''' ErrorDescription, and eeNone clears both. The unused slot is blanked in each case. A Nothing
    ''' Region is ignored.
    ''' </summary>
    Public Sub Region_State_Set(ByVal Region As Zendelor.AddIn.DRID.Region, ByVal State As Zendelor.AddIn.DRID.EState, Optional ByVal errorState As Zendelor.AddIn.DRID.EError = Zendelor.AddIn.DRID.EError.eeNone, Optional ByVal Message As CLanguageTransformer = Nothing)
        Try
            If Not IsNothing(Region) Then
                ' State and ErrorState are written before errorState is checked, so when the
                ' Select throws (missing Message, unknown state), the region keeps these new
                ' values and the pattern change.
                Region.State = State
                Region.ErrorState = errorState

                If IsNothing(Message) Then
                    mCleaner.ClearStoredPattern(Region)
                Else
                    Message.StorePattern(Region)
                End If

                Select Case errorState
                    Case Zendelor.AddIn.DRID.EError.eeConstraintError
                        Region.ErrorDescription = ""
                        If Not IsNothing(Message) Then
                            Region.ConstraintMessage = Message.Text
                        Else
                            ' This throw is caught by this method's own handler and rethrown as an
                            ' ApplicationException that wraps it.
                            Throw New ApplicationException("Region_State_Set: Need constrain text for region " & Region.Name)
                        End If
                    Case Zendelor.AddIn.DRID.EError.eeNone
                        Region.ErrorDescription = ""
                        Region.ConstraintMessage = ""
                    Case Zendelor.AddIn.DRID.EError.eePreProcessingError, _
                         Zendelor.AddIn.DRID.EError.eePostProcessingError, _
                         Zendelor.AddIn.DRID.EError.eeOCRError
                        Region.ConstraintMessage = ""
                        If Not IsNothing(Message) Then
                            Region.ErrorDescription = Message.Text
                        Else
                            Throw New ApplicationException("Region_State_Set: Need constrain text for region " & Region.Name)
                        End If
                    Case Else
                        ' Any error state not named in the cases above lands here, so a new EError
                        ' value needs its own Case before it can be used.
                        Throw New ApplicationException("Region_State_Set: Unknown error state " & CType(errorState, Integer) & " for region " & Region.Name)
                End Select
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Puts Message.Text in ErrorDescription and blanks ConstraintMessage without touching State or
    ''' ErrorState. The tag becomes Message.StoreToString(""); if that returns an empty string, the
    ''' tag is removed. A Nothing Message fails on .Text and surfaces wrapped.
    ''' </summary>
    Public Sub Region_SetErrorMsg(ByVal Region As Zendelor.AddIn.DRID.Region, ByVal Message As CLanguageTransformer)
        Try
            If Not IsNothing(Region) Then
                Region.ConstraintMessage = ""
                Region.ErrorDescription = Message.Text
                mTagManager.SetRegionTag(Region, Message.StoreToString(""))
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Field counterpart that fills ConstraintMessage and blanks ErrorDescription instead; like the
    ''' error setter, it leaves State and ErrorState unchanged.
    ''' </summary>
    Public Sub Region_SetConstraintMsg(ByVal Region As Zendelor.AddIn.DRID.Field, ByVal Message As CLanguageTransformer)
        Try
            If Not IsNothing(Region) Then
                Region.ConstraintMessage = Message.Text
                Region.ErrorDescription = ""
                mTagManager.SetRegionTag(Region, Message.StoreToString(""))
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same as the Region version, but takes a Field and uses the tag manager's Field overload.
    ''' </summary>
    Public Sub Region_SetErrorMsg(ByVal Region As Zendelor.AddIn.DRID.Field, ByVal Message As CLanguageTransformer)
        Try
            If Not IsNothing(Region) Then
                Region.ConstraintMessage = ""
                Region.ErrorDescription = Message.Text
                mTagManager.SetRegionTag(Region, Message.StoreToString(""))
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Skips Nothing itself and has no handler of its own, so errors arrive with only the wrapping
    ''' added by the Region overload.
    ''' </summary>
    Public Sub Region_State_Set(ByVal Region As Zendelor.AddIn.DRID.Field, ByVal State As Zendelor.AddIn.DRID.EState, Optional ByVal errorState As Zendelor.AddIn.DRID.EError = Zendelor.AddIn.DRID.EError.eeNone, Optional ByVal Message As CLanguageTransformer = Nothing)
        If Not (Region Is Nothing) Then
            Region_State_Set(Region.ToRegion, State, errorState, Message)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing table fails on ToRegion and is reported as a wrapped ApplicationException; the
    ''' Field overload ignores Nothing instead.
    ''' </summary>
    Public Sub Region_State_Set(ByVal Region As Zendelor.AddIn.DRID.Table, ByVal State As Zendelor.AddIn.DRID.EState, Optional ByVal errorState As Zendelor.AddIn.DRID.EError = Zendelor.AddIn.DRID.EError.eeNone, Optional ByVal Message As CLanguageTransformer = Nothing)
        Try
            Region_State_Set(Region.ToRegion, State, errorState, Message)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Like Region_State_Set, but also writes Region.Value.Text and accepts only eeConstraintError
    ''' and eeNone. Any other error state, including the processing and OCR errors, throws after
    ''' State, Value.Text and ErrorState are already assigned.
    ''' </summary>
    Public Sub Region_Set_Always(ByVal Region As Zendelor.AddIn.DRID.Field, ByVal RegionValueText As String, ByVal State As Zendelor.AddIn.DRID.EState, ByVal errorState As Zendelor.AddIn.DRID.EError, Optional ByVal conMessage As CLanguageTransformer = Nothing)
        Try
            If Not IsNothing(Region) Then
                Region.State = State
                Region.Value.Text = RegionValueText
                Region.ErrorState = errorState

                If Not IsNothing(conMessage) Then
                    conMessage.StorePattern(Region)
                Else
                    mCleaner.ClearStoredPattern(Region)
                End If

                Select Case errorState
                    Case Zendelor.AddIn.DRID.EError.eeConstraintError
                        Region.ErrorDescription = ""
                        If Not IsNothing(conMessage) Then
                            Region.ConstraintMessage = conMessage.Text
                        Else
                            Throw New ApplicationException("Region_Set_Always: Need constrain text for region " & Region.Name)
                        End If
                    Case Zendelor.AddIn.DRID.EError.eeNone
                        Region.ErrorDescription = ""
                        Region.ConstraintMessage = ""
                    Case Else
                        Throw New ApplicationException("Region_Set_Always: Unknown error state " & CType(errorState, Integer) & " for region " & Region.Name)
                End Select
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub Regions_State_Set(ByVal Regions As Zendelor.AddIn.DRID.Field(), ByVal State As Zendelor.AddIn.DRID.EState, Optional ByVal errorState As Zendelor.AddIn.DRID.EError = Zendelor.AddIn.DRID.EError.eeNone, Optional ByVal Message As CLanguageTransformer = Nothing)
        Try
            ' An empty array (UBound below LBound) runs no iterations. Nothing entries are
            ' skipped, and only fields whose Name is enabled in the global SPAP configuration are
            ' updated. The first failure stops the loop, leaving earlier fields already changed.
            For ndx As Integer = LBound(Regions) To UBound(Regions)
                If Not Regions(ndx) Is Nothing Then
                    If AccPayGlobals.Globals.SPAP.Config.EnabledFields.IsEnabled(Regions(ndx).Name) Then Region_State_Set(Regions(ndx), State, errorState, Message)
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each instance gets its own tag manager from the factory and its own mCleaner.
    ''' </summary>
    Public Sub New()
        mTagManager = CRegionTagManager.GetNewCRegionTagManager()
        mCleaner = New CLanguageTransformer
    End Sub

End Class
End Namespace
