Imports ADODB
Imports System.Threading.Timer
Imports System.Threading

Namespace SPAP
#Region " --------------------- Public Code --------------------- "

''' <summary>
''' </summary>
''' <remarks>
''' </remarks>
Public Class DBConnection
    Inherits AccPayConnection

#Region " ------------------------------------------------ Declarations ----------------------------------------------- "

    ''' <summary>
    ''' Holds the idle-expiry timer. It stays Nothing when Connect is given an expiration time of 0.
    ''' </summary>
    Private WithEvents _connTimer As System.Threading.Timer  ' accept events of Timer

#End Region '------------------------------------------------ Declarations -----------------------------------------------

#Region " ------------------------------------------------ Constructors ----------------------------------------------- "

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New(Constants.DrareNoionPrefix)
        _connTimer = Nothing
    End Sub

    ''' <summary>
    ''' Creates a Standalone Connection
    ''' </summary>
    ''' <param name="prefix">the prefix to use</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prefix As String)
        MyBase.New(prefix)
        _connTimer = Nothing
    End Sub

#End Region '------------------------------------------------ Constructors -----------------------------------------------

#Region " ------------------------------------------------ Methods ----------------------------------------------- "

    ''' <summary>
    ''' Creates a new ADO.NET connection using the properties initalized at runtime
    ''' or the specified connection string
    ''' </summary>
    ''' <param name="connectionString">the connection string</param>
    ''' <param name="expirationTime">the expiration time (if 0, the object will never expire.)</param>
    ''' <remarks>
    ''' If the connection string is not specified, the runtime configured
    ''' properties will be used from config.xml
    ''' </remarks>
    ''' <exception cref="ApplicationException">in case of error</exception>
    ''' <seealso cref="IsTimeSet"/>
    ''' <seealso cref="GetTime"/>
    Public Overloads Sub Connect(ByVal connectionString As String, ByVal expirationTime As Integer)

        Try

            ' Only Nothing builds the string from configuration. An empty string is passed to
            ' MyBase.Connect unchanged.
            Dim sConnection As String = connectionString
            If (sConnection Is Nothing) Then
                ' a Normal ADO ConnectionString would look like this:
                ' "Provider= either the OLEDB Provider for ODBC Drivers (MSDASQL) or any OLEDB-Provider for your DBMS;Server=xxx;UID=xxx;PWD=xxx;Database==xxx;ODBC Connect/OLEDB- DSN=dsn=Sybase300;"
                sConnection = String.Format("Provider=Sqloledb;" & _
                    "Server={2}" & IIf(App.Config.Option_GetConfig("AccPaySupSQLServerPort", 0) <> 0, ",", IIf(App.Config.Option_GetConfig("AccPaySupSQLServerDBInstance", 1) <> "", "\", ";")) & _
                    "{0};{1};" & _
                    "Data Source={2};" & _
                        "Database={3};" & _
                        "UID={4};" & _
                        "PWD={5};" & _
                        "ODBC Connect/OLEDB- DSN={2};", _
                        IIf(App.Config.Option_GetConfig("AccPaySupSQLServerPort", 0) <> 0, App.Config.Option_GetConfig("AccPaySupSQLServerPort", 0), _
                    IIf(App.Config.Option_GetConfig("AccPaySupSQLServerDBInstance", 1) <> "", App.Config.Option_GetConfig("AccPaySupSQLServerDBInstance", 1), "")), _
                    IIf((App.Config.Option_GetConfig("AccPaySupSQLServerSSPI", 1) = 1 And App.Config.Option_GetConfig("AccPaySupSQLServerUID", 1) = ""), "Integrated Security=SSPI", ""), _
                        m_Source, _
                        m_Database, _
                        m_Uid, _
                        Utils.Undash(m_Pwd))
                ' Only the source and the port are written to the console. The UID and password
                ' are not.
                Console.WriteLine("Current Location for Source= sent: " & m_Source)
                Console.WriteLine("Portnr. used: " & App.Config.Option_GetConfig("AccPaySupSQLServerPort", 0))
            End If

            ' The connection is opened before any timer exists, so a failing connect never creates
            ' a timer.
            MyBase.Connect(sConnection)

            'CASE Timer expired set connection to nothing
            If (expirationTime = 0) Then
                'too many open DB connections/users read-only it is not necessary
                '  to implement the expiration timer
                _connTimer = Nothing
            Else
                'Create a timer to check the connecction idle time 
                _connTimer = New System.Threading.Timer(New TimerCallback(AddressOf ConnExpire), Nothing, expirationTime, expirationTime)

                SetTime()
            End If

        Catch ex As Exception
            ' The original exception is kept as InnerException. Its stack trace is added to the
            ' message only when it has an inner exception of its own.
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' _connection object set to nothing if expired
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Private Sub ConnExpire(ByVal state As Object)
        ' This only drops the reference once the stored time is past; it does not close the
        ' connection. Errors are swallowed because this runs on a timer thread.
        Try

            If (IsTimeSet()) Then
                If (GetTime() < DateTime.Now) Then
                    Me.m_Connection = Nothing
                End If
            End If
        Catch ex As Exception
            'a ConnectionClose raises also an exception because the object is null
        End Try
    End Sub

#End Region '------------------------------------------------ Methods -----------------------------------------------

End Class
#End Region

#Region " -------------------------------------------------- Private Code -------------------------------------------------- "

#End Region

End Namespace
