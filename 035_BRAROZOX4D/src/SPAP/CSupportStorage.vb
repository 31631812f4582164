' Holds the support state of one component: config, batch, log, exception records and version
' strings. CatchException timestamps each reported exception and adds context from
' CollectInformation. It keeps the record in a numbered dictionary and rewrites the whole
' dictionary at once into a zipped graph stored as a user property of the current job's SuperDoc.
' That property is named by GetPropertyName, so the records travel with the job.
' LoadExceptionsFromBatchProperty rebuilds the dictionary from that property, and ClearExceptions
' empties both the dictionary and the property. The persistence methods swallow their own errors;
' the accessors and the remaining methods rethrow them as ApplicationException.
Imports System.Windows.Forms

Namespace SPAP
#Region " --------------------- Public Code --------------------- "

''' <summary>
''' Class to provide and handle a powerful Storage for the ClassLibrary
''' that can be exchanged in buffers to the suppot-engineer eMail-Adress
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> Friend Class CSupportStorage

    Private m_SupportConfig As CSupportConfig

    ''' <summary>
    ''' The constructor creates this, and the Batch getter recreates it if it is ever Nothing.
    ''' </summary>
    Private m_SupportBatch As CSupportBatch
    Private CreationTime As Date

    Private m_SupportLog As CSupportLog

    ''' <summary>
    ''' Keyed 1..n. Entries are only added with key Count+1 and only removed by clearing the whole
    ''' dictionary, so the keys stay contiguous.
    ''' </summary>
    Private m_ThownExceptions As Dictionary(Of Integer, SExceptionStructure)
    Private m_AccPayVersion As String
    Private m_VerifyVersion As String

    Public Property AccPayVersion() As String
        Get
            ' The error wrapping matches the rest of the class: the message, plus the stack trace
            ' only when the caught exception has an inner exception, with the original kept as the
            ' inner exception.
            Try
                Return m_AccPayVersion
            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_AccPayVersion = Value
            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
   
    Public Property VerifyVersion() As String
        Get
            Try
                Return m_VerifyVersion
            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_VerifyVersion = Value
            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Initialize the SupportStorage
    ''' </summary>
    Public Sub New()
        Try

            ' Nothing is read from the current job here. The exception dictionary starts empty
            ' until LoadExceptionsFromBatchProperty is called.
            m_SupportConfig = New CSupportConfig
            m_SupportBatch = New CSupportBatch
            CreationTime = Now()

            m_ThownExceptions = New Dictionary(Of Integer, SExceptionStructure)
            m_SupportLog = New CSupportLog

        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public ReadOnly Property Config() As CSupportConfig
        Get
            Try

                Return m_SupportConfig

            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property

    Public ReadOnly Property Batch() As CSupportBatch
        Get
            Try
                ' Callers always receive an instance, even if the field was set to Nothing.
                If (Information.IsNothing(m_SupportBatch)) Then
                    m_SupportBatch = New CSupportBatch
                End If

                Return m_SupportBatch

            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property

    Public ReadOnly Property Log() As CSupportLog
        Get
            Try

                Return m_SupportLog

            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Never throws, so it can be called from inside other catch blocks. The stored text is the
    ''' message, plus the stack trace when an inner exception exists, plus a line break and the text
    ''' from CollectInformation.
    ''' </summary>
    Public Sub CatchException(ex As Exception)
        Try
            Dim _ex As New SExceptionStructure
            _ex.TimeStamp = Now()
            If (Information.IsNothing(ex.InnerException)) Then
                _ex.Exception = ex.Message
            Else
                _ex.Exception = ex.Message & vbCrLf & ex.StackTrace
            End If
            _ex.Exception = _ex.Exception & vbCrLf & CollectInformation()

            ' Recreates a missing dictionary so the Add below cannot fail on Nothing.
            If (Information.IsNothing(m_ThownExceptions)) Then
                m_ThownExceptions = New Dictionary(Of Integer, SExceptionStructure)
            End If

            ' Keys continue from the current count; for example, with three stored records the new
            ' one gets key 4. The following call then writes the full dictionary to the job
            ' property, so the SuperDoc carries every record so far.
            m_ThownExceptions.Add(m_ThownExceptions.Count + 1, _ex)

            ' Store the variable into the Batch 
            StoreExceptionsToBatchProperty()
        Catch
            'do not take care of any exceptions
        End Try
    End Sub
     
    ''' <summary>
    ''' Starts with the component role. For roles containing Verify or Supervisor, it adds a line
    ''' with the document ID, error state and error description when CVerifyCorePointer.GetComponent
    ''' returns True. A failure while reading the document keeps only the role; a failure anywhere
    ''' else returns an empty string.
    ''' </summary>
    Private Function CollectInformation() As String
        Try
            Dim sReturn As String = ""
            sReturn = App.ComponentRole
            If (InStr(App.ComponentRole, "Verify") > 0 Or InStr(App.ComponentRole, "Supervisor") > 0) Then
                Try
                    Dim _doc As Zendelor.AddIn.DCore.Document = Nothing
                    Dim _superdoc As Zendelor.AddIn.DCore.SuperDoc = Nothing
                    Dim _rid As Zendelor.AddIn.DRID.RID = Nothing
                    If (CVerifyCorePointer.GetComponent(_doc, _superdoc, _rid) = True) Then
                        ' ErrorState and ErrorDescription are joined directly, with no separator.
                        sReturn = sReturn & vbCrLf & "DocID=" & _doc.Id & " ErrorState=" & _doc.ErrorState & _doc.ErrorDescription
                    End If
                Catch
                    'do not take care of errors
                End Try
            End If
            Return sReturn
        Catch
            'do not take care of errors
        End Try
        Return ""
    End Function

    Friend Function GetExceptions() As Dictionary(Of Integer, SExceptionStructure)
        Try
            Return m_ThownExceptions
        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Function GetPropertyName() As String
        Try
            ' Prefers the job document property SPAPSupport over Support. An empty result means
            ' neither exists, and each caller then leaves storage alone.
            If (App.Config.DocPropertyExists(eDXBoosterDocPropertyType.DXBOOSTER_DOCPROPERTY_JOB, "SPAPSupport")) Then
                Return "SPAPSupport"
            ElseIf (App.Config.DocPropertyExists(eDXBoosterDocPropertyType.DXBOOSTER_DOCPROPERTY_JOB, "Support")) Then
                Return "Support"
            Else
                Return ""
            End If
        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Sub StoreExceptionsToBatchProperty()
        Try
            ' Nothing is written while the dictionary is empty, so an empty list never overwrites
            ' a stored property; removing it is the job of ClearExceptions.
            If (m_ThownExceptions.Count > 0 AndAlso Not Information.IsNothing(App) AndAlso Not Information.IsNothing(App.CurrentJob)) Then
                Dim sStorePropertyName As String = GetPropertyName()
                If (sStorePropertyName <> "") Then
                    Dim _SuperDoc As Zendelor.AddIn.DCore.SuperDoc = App.CurrentJob.SuperDoc
                    If (Not Information.IsNothing(_SuperDoc)) Then
                        Dim _dgraph As Zendelor.AddIn.LibDGraph2.DGraph = DXBooster.ObjectFactory.CreateDGraph()
                        ' Graph layout: one EXCEPTIONS node, with one EXCEPTION child per record
                        ' in the dictionary's enumeration order.
                        Dim _nExceptions As Zendelor.AddIn.LibDGraph2.DNode = _dgraph.CreateChild("EXCEPTIONS", False)

                        For Each ii As Integer In m_ThownExceptions.Keys
                            Dim nItem As Zendelor.AddIn.LibDGraph2.DNode = _nExceptions.CreateChild("EXCEPTION", False)
                            Dim _exception As SExceptionStructure = m_ThownExceptions.Item(ii)
                            ' Each value is the timestamp in the sortable s format, then ||, then
                            ' the text with every CRLF replaced by ||. For example, lines A and B
                            ' become timestamp||A||B. LoadExceptionsFromBatchProperty splits on
                            ' the same separator.
                            nItem.SetValueString(Format(_exception.TimeStamp, "s") & "||" & Replace(_exception.Exception.ToString, vbCrLf, "||"))
                        Next

                        ' Each call replaces the whole property value with the new zipped graph.
                        _SuperDoc.UserProperty(sStorePropertyName) = _dgraph.SaveToZippedBinaryBuffer
                    End If
                End If
            End If
        Catch
            'do not take care of errors
        End Try
    End Sub

    Friend Sub LoadExceptionsFromBatchProperty()
        Try
            ' Memory is cleared first, so afterwards the dictionary holds exactly what the job
            ' property contains, or nothing if the property is missing or empty.
            If (m_ThownExceptions.Count > 0) Then
                'clear the exceptions if we already have them in the memory
                m_ThownExceptions.Clear()
            End If
            If (Not Information.IsNothing(App) AndAlso Not Information.IsNothing(App.CurrentJob)) Then
                Dim sStorePropertyName As String = GetPropertyName()
                If (sStorePropertyName <> "") Then
                    Dim _SuperDoc As Zendelor.AddIn.DCore.SuperDoc = App.CurrentJob.SuperDoc
                    ' A size of zero means nothing is stored, or ClearExceptions removed it, so no
                    ' graph is loaded.
                    If (Not Information.IsNothing(_SuperDoc)) AndAlso _SuperDoc.UserPropertySize(sStorePropertyName) > 0 Then
                        Dim _dgraph As Zendelor.AddIn.LibDGraph2.DGraph = DXBooster.ObjectFactory.CreateDGraph()
                        _dgraph.LoadFromZippedBinaryBuffer(_SuperDoc.UserProperty(sStorePropertyName))
                        If (_dgraph.HasChildren = True) Then
                            Dim ncol As Zendelor.AddIn.LibDGraph2.DNodeCollection = _dgraph.GetChildrenOfType("EXCEPTIONS")
                            If (ncol.Count > 0) Then
                                ' Only the first EXCEPTIONS node is read.
                                Dim _nExceptions As Zendelor.AddIn.LibDGraph2.DNode = ncol.Item(0)
                                'OK here we have the EXCEPTIONS node and we can update the list
                                If (_nExceptions.HasChildren) Then
                                    For Each nItem As Zendelor.AddIn.LibDGraph2.DNode In _nExceptions.Children
                                        Dim sMessage As String = nItem.GetValueString()
                                        ' Values without the || separator are skipped entirely.
                                        If (InStr(sMessage, "||") > 0) Then
                                            Dim aStrings() As String = Split(sMessage, "||")
                                            Dim _ex As New SExceptionStructure

                                            Try
                                                ' If CDate cannot parse the timestamp, the field
                                                ' keeps its default value, and the record is still
                                                ' added.
                                                _ex.TimeStamp = CDate(aStrings(0))
                                            Catch
                                            End Try

                                            ' Segment 1 is the first text line. Later non-blank
                                            ' segments are joined back with CRLF, so
                                            ' timestamp||A||||B reloads as A, CRLF, B, with the
                                            ' empty segment dropped.
                                            _ex.Exception = aStrings(1)
                                            If (UBound(aStrings) > 1) Then
                                                For i As Integer = 2 To UBound(aStrings)
                                                    If (Trim(aStrings(i)) <> "") Then
                                                        _ex.Exception = _ex.Exception & vbCrLf & aStrings(i)
                                                    End If
                                                Next
                                            End If

                                            ' Keys are renumbered 1..n in the order the nodes are
                                            ' read.
                                            m_ThownExceptions.Add(m_ThownExceptions.Count + 1, _ex)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            'do not take care of errors
        End Try
    End Sub

    Friend Sub ClearExceptions()
        Try
            ' Empties memory first, then sets the job property to Nothing, touching the property
            ' only when it currently has content.
            If (m_ThownExceptions.Count > 0) Then
                'clear the exceptions if we already have them in the memory
                m_ThownExceptions.Clear()
            End If
            If (Not Information.IsNothing(App) AndAlso Not Information.IsNothing(App.CurrentJob)) Then
                Dim sStorePropertyName As String = GetPropertyName()
                If (sStorePropertyName <> "") Then
                    Dim _SuperDoc As Zendelor.AddIn.DCore.SuperDoc = App.CurrentJob.SuperDoc
                    If (Not Information.IsNothing(_SuperDoc)) AndAlso _SuperDoc.UserPropertySize(sStorePropertyName) > 0 Then
                        _SuperDoc.UserProperty(sStorePropertyName) = Nothing
                    End If
                End If
            End If
        Catch
            'do not take care of errors
        End Try
    End Sub

    ''' <summary>
    ''' Returns two groups, "System" and "Jalnevo". Memory values are raw byte counts. Version text
    ''' is read from intSupport, not from this instance's properties.
    ''' </summary>
    Friend Function GetSystemInformation() As Dictionary(Of String, List(Of String))
        Try
            Dim dicReturn As New Dictionary(Of String, List(Of String))
            Dim _Lstring As New List(Of String)
            Dim _Lstring2 As List(Of String)

            '------ general system info
            _Lstring.Add("OS Name" & My.Computer.Info.OSFullName)
            ' IIf evaluates both of its branches, and only the bitness label depends on Is64BitOS.
            _Lstring.Add("OS Plattform " & My.Computer.Info.OSPlatform & " or higher" & IIf(Is64BitOS(), " / 64Bit", " / 32Bit"))
            _Lstring.Add("PhysicalMemory " & My.Computer.Info.AvailablePhysicalMemory & " of " & My.Computer.Info.TotalPhysicalMemory)
            _Lstring.Add("VirtualMemory " & My.Computer.Info.AvailableVirtualMemory & " of " & My.Computer.Info.TotalVirtualMemory)
            _Lstring.Add("Computer " & My.Computer.Name)
            _Lstring.Add("User " & GetUserName())
            dicReturn.Add("System", _Lstring)

            '------ Booster Information
            _Lstring2 = New List(Of String)
            _Lstring2.Add("Context Accounts Payable : " & intSupport.AccPayVersion)
            _Lstring2.Add("Booster : " & VersionString)
            _Lstring2.Add("ContextEngine : " & AccPayGlobals.gContextEngine.Version)
            _Lstring2.Add("CoreVersion : " & App.CoreVersion)
            _Lstring2.Add("CIDVersion : " & App.Config.CID.Control.CIDVersion)
            _Lstring2.Add("ComponentRole : " & App.ComponentRole)
            ' The Verify Version line appears only when a verify version has been set.
            If (intSupport.VerifyVersion <> "") Then
                _Lstring2.Add("Verify Version : " & intSupport.VerifyVersion)
            End If
            dicReturn.Add("Jalnevo", _Lstring2)

            Return dicReturn
        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

End Class

#End Region '--------------------- Public Code ---------------------

End Namespace
