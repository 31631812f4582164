' Keeps two lookups in CXLanguageProxy, and runs the setup of the CBoost and CValuta helpers in
' DXBooster. A DXBooster is constructed first. Connect then stores the controller and context
' engine, creates both helpers and calls Reset, which renews the support storage, applies a
' registry debug switch and resets the helpers. The debug flag, version text, support storage, log
' switch and context engine are names not declared in either class. DXBooster reads and writes
' them but does not own them. Most members rethrow failures as ApplicationException, but the three
' exception-storage methods at the end swallow them.
Imports System.Runtime.InteropServices
Imports Zendelor.AddIn.Batches
Imports Zendelor.AddIn.DContext

Imports Zendelor.AddIn.Base
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DData
Imports BRAROZO.X4D.SPCore


Namespace SPAP

    ''' <summary>
    ''' Holds two independent sorted maps, one from integer keys to CLanguageTransformer objects and
    ''' one from string keys to string values; no member moves data between them.
    ''' </summary>
    Friend Class CXLanguageProxy
        Private Const PrimaryCapacity As Integer = 5
        ''' <summary>
        ''' Filled only by the integer SetItem. Each entry is built from the key, the pattern, an
        ''' empty string and the config values passed at that call.
        ''' </summary>
        Private ItemsPattern As SortedDictionary(Of Integer, CLanguageTransformer)
        ''' <summary>
        ''' A SortedDictionary with string keys uses the default string comparer, and a Nothing key
        ''' makes any lookup throw ArgumentNullException, which is rethrown wrapped.
        ''' </summary>
        Private ItemsRegionName As SortedDictionary(Of String, String)


        Public Sub ClearAll()
            Try
                ItemsPattern.Clear()
                ItemsRegionName.Clear()
            Catch ex As Exception
                ' Every wrapper in this file follows the same rule. If the caught exception has no
                ' inner exception, only its message is copied. Otherwise its stack trace is
                ' appended to the message. The original is always kept as the inner exception.
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' On a hit it returns True with the stored transformer. On a miss it returns False with a
        ''' fresh transformer built from Key and Pattern that is not stored, so Contains(Key) stays
        ''' False afterwards.
        ''' </summary>
        Public Function GetItem(ByVal Key As Integer, ByVal Pattern As String, ByRef Value As CLanguageTransformer) As Boolean
            Try
                If ItemsPattern.ContainsKey(Key) Then
                    Value = ItemsPattern.Item(Key)
                    Return True
                End If
                ' Pattern matters only on a miss. After SetItem(7, "p", vals), GetItem(7, "other",
                ' v) hands back the transformer built with "p".
                Value = New CLanguageTransformer(Key, Pattern)
                Return False
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        Public Function Contains(ByVal Key As Integer) As Boolean
            Try
                Return ItemsPattern.ContainsKey(Key)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as the ByRef overload without the hit flag, so callers cannot tell a stored
        ''' transformer from a freshly built one.
        ''' </summary>
        Public Function GetItem(ByVal Key As Integer, ByVal Pattern As String) As CLanguageTransformer
            Try
                If ItemsPattern.ContainsKey(Key) Then
                    Return ItemsPattern.Item(Key)
                End If
                Return New CLanguageTransformer(Key, Pattern)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Looks only in the region-name map. On a miss, Value keeps whatever the caller passed in.
        ''' </summary>
        Public Function GetItem(ByVal Key As String, ByRef Value As String) As Boolean
            Try
                If ItemsRegionName.ContainsKey(Key) Then
                    Value = ItemsRegionName.Item(Key)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' An existing key is replaced by a new transformer rather than updated, so nothing from
        ''' the earlier entry survives.
        ''' </summary>
        Public Function SetItem(ByVal Key As Integer, ByVal Pattern As String, ByVal ConfigLanguageValues As String()) As Boolean
            Try
                If ItemsPattern.ContainsKey(Key) Then
                    ItemsPattern.Item(Key) = New CLanguageTransformer(Key, Pattern, "", ConfigLanguageValues)
                Else
                    ItemsPattern.Add(Key, New CLanguageTransformer(Key, Pattern, "", ConfigLanguageValues))
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Inserts or overwrites the string value for Key in the region-name map;
        ''' ConfigLanguageValues does not take part.
        ''' </summary>
        Public Function SetItem(ByVal Key As String, ByVal Value As String, ByVal ConfigLanguageValues As String()) As Boolean
            Try
                If ItemsRegionName.ContainsKey(Key) Then
                    ItemsRegionName.Item(Key) = Value
                Else
                    ItemsRegionName.Add(Key, Value)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        Public Sub New()
            Try
                ItemsPattern = New SortedDictionary(Of Integer, CLanguageTransformer)
                ItemsRegionName = New SortedDictionary(Of String, String)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Connects the two helpers to the controller and context engine, and hands out
    ''' region-alternative objects that share its controller and debug flag.
    ''' </summary>
    <CLSCompliant(True)> _
    Friend Class DXBooster
        Implements IDisposable

        Private m_CoreApplication As Controller
        ''' <summary>
        ''' Set True on entry to Connect and False by Dispose(True) and by the constructor; no
        ''' member shown here reads it.
        ''' </summary>
        Private m_initialization As Boolean
        ''' <summary>
        ''' Stays Nothing until Connect runs with a non-Nothing controller. XBooster returns Nothing
        ''' before that.
        ''' </summary>
        Private m_XBooster As CBoost = Nothing
        Private m_XValuta As CValuta = Nothing


        Public Shared ObjectFactory As Zendelor.AddIn.ObjectFactory


        ''' <summary>
        ''' The value lives in BoosterDebugModus rather than in this instance. Setting it also
        ''' pushes the value into the CBoost helper when one exists, but not into region
        ''' alternatives created earlier.
        ''' </summary>
        Public Property DebugModus() As Boolean
            Get
                Try
                    Return BoosterDebugModus
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal value As Boolean)
                Try
                    BoosterDebugModus = value
                    If Not IsNothing(m_XBooster) Then
                        m_XBooster.DebugModus = value
                    End If
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        Public ReadOnly Property Version() As String
            Get
                Try
                    Return VersionString
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property


        Public ReadOnly Property XBooster() As CBoost
            Get
                Try
                    Return m_XBooster
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        Friend ReadOnly Property XValuta() As CValuta
            Get
                Try
                    Return m_XValuta
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns whatever intSupport currently refers to; New and Reset each replace it, so a
        ''' reference kept from an earlier call can go stale.
        ''' </summary>
        Friend ReadOnly Property Support() As CSupportStorage
            Get
                Try
                    Return intSupport
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        Friend Property SupportLogBooster() As Boolean
            Get
                Try
                    Return gSupportLogBooster
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal value As Boolean)
                Try
                    gSupportLogBooster = value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        <ComVisible(False)> _
        Public Sub Connect(ByVal AppObject As Controller, ByVal ContextEngineObject As Zendelor.AddIn.DContext.Context)
            Try
                Me.m_initialization = True
                m_CoreApplication = AppObject
                If m_CoreApplication Is Nothing Then
                    Exit Sub
                End If
                gContextEngine = ContextEngineObject
                m_XBooster = New CBoost
                m_XValuta = New CValuta

                ' When the license parameter reads exactly "1", BoosterActivate is set; otherwise
                ' it is left as it was.
                If modLicensing.GetLicenseParameterValue("Context_AccPay", m_CoreApplication) = "1" Then
                    BoosterActivate = "CONFIGDEVELOPER"
                End If
                ' Reset must come after the helpers are created, because it calls Reset on both of
                ' them.
                Reset()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Requires a prior successful Connect. With m_XBooster or m_XValuta still Nothing, the
        ''' Reset calls fail and the failure comes back as an ApplicationException.
        ''' </summary>
        Public Sub Reset()
            Try
                ' A fresh support storage replaces the old one, so exceptions kept there before
                ' this call are no longer reachable through Support.
                intSupport = New CSupportStorage
                LogMessage(VersionString, "Init", True)
                ' The default 0 covers a missing value. If the key itself is missing, GetValue
                ' returns Nothing and CInt turns that into 0. Any positive value switches
                ' debugging on. A zero never switches it off, so an earlier True survives.
                If CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\Context\SPAP", "DebugModus", 0)) > 0 Then
                    DebugModus = True
                    gContextEngine.DebugMask = 3
                    ' The DebugModus setter has already pushed True into the CBoost helper, so
                    ' this repeats that step. All debug settings are applied before the helpers
                    ' are reset.
                    m_XBooster.DebugModus = True
                End If
                m_XBooster.Reset()
                m_XValuta.Reset()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Builds a new CRegionAlternatives on each call without keeping it. It is connected to the
        ''' stored controller, which is Nothing if Connect never ran, and it takes the debug flag as
        ''' it is at that moment.
        ''' </summary>
        Friend Function CreateRegionAlternatives() As CRegionAlternatives
            Try
                Dim m_RegionAlternatives As New CRegionAlternatives
                m_RegionAlternatives.Connect(m_CoreApplication)
                m_RegionAlternatives.DebugModus = BoosterDebugModus
                Return m_RegionAlternatives
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

#Region "IDisposable Support"
        ''' <summary>
        ''' Runs the disposing path and then stops the finalizer from calling Dispose(False) later.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                Dispose(True)
                GC.SuppressFinalize(Me)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Only clears the initialization flag. The controller, context engine and helper objects
        ''' remain referenced.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    Me.m_initialization = False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

#End Region

        Public Sub New()
            Try
                Me.m_initialization = False
                ' The shared support storage is set up here, so Support and the exception methods
                ' work even before Connect.
                intSupport = New CSupportStorage

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Passes the exception to the current support storage. Any failure inside that call is
        ''' discarded, so this method never throws to its caller.
        ''' </summary>
        Public Sub CatchException(ByVal e As Exception)
            Try
                Support.CatchException(e)
            Catch ex As Exception
                'Do nothing
            End Try
        End Sub

        ''' <summary>
        ''' Fills the support storage from the batch property, discarding any failure in the same
        ''' way.
        ''' </summary>
        Public Sub LoadExceptionsFromBatch()
            Try
                Support.LoadExceptionsFromBatchProperty()
            Catch ex As Exception
                'Do nothing
            End Try
        End Sub

        ''' <summary>
        ''' Empties the exceptions held in the current support storage. Since Reset replaces that
        ''' storage, a call made before a Reset has no effect on the storage used afterwards.
        ''' </summary>
        Public Sub ClearExceptions()
            Try
                Support.ClearExceptions()
            Catch ex As Exception
                'Do nothing
            End Try
        End Sub

    End Class

End Namespace
