' Holds one loaded project CID together with its config and language graphs, loads them either
' from the controller's current configuration or from a file, and writes them back as
' revision-numbered files. Both LoadProject overloads take a CID, read two custom nodes from its
' base configuration, wrap each in a new CXConfigDGraph or CXLanguageDGraph, then read the
' Language key from the config graph and have the shared CXLanguageManager load its proxies. That
' manager is also published through the shared CLanguageTransformer.gLanguageManager, so the
' constructor and Reset replace it for all transformers. CidLoaded gates ClientName and
' SaveProject, and SaveProject copies the graphs back into the CID, raises the revision and saves.
' Most other methods forward to the language manager, and most methods rewrap any exception in an
' ApplicationException.
Imports BRAROZO.X4D.CAT
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DGraph
Imports Zendelor.AddIn.LibDGraph2

Namespace SPAP
''' <summary>
''' Create it, then call one LoadProject overload before using XConfig, XLanguage or SaveProject.
''' Until then the graph fields are Nothing and CidLoaded is False.
''' </summary>
Friend Class CXConfigProject
    ''' <summary>
    ''' Both LoadProject overloads assign this, so it can hold a CID while CidLoaded is False.
    ''' Examples are the client id 0 refusal and a failed file load.
    ''' </summary>
    Private m_Cid As Zendelor.AddIn.DCID.CID
    ''' <summary>
    ''' Set only on a successful file load and by SaveProject. The controller overload leaves it
    ''' unchanged.
    ''' </summary>
    Private CurrentFilename As String
    ''' <summary>
    ''' True once a CID was obtained. While False, ClientName returns an empty string or drops
    ''' writes, and SaveProject only sets a message.
    ''' </summary>
    Private CidLoaded As Boolean

    'NEW
    Private CustomDGraph As Zendelor.AddIn.LibDGraph2.DGraph
    ''' <summary>
    ''' These hold the raw config and language graphs read from the CID's custom nodes, or fresh
    ''' empty graphs when a node is missing. Every rebuilding load replaces them.
    ''' </summary>
    Private CustomDGraph2 As Zendelor.AddIn.LibDGraph2.DGraph

    ''' <summary>
    ''' These wrappers are created anew on each rebuilding load and pointed at CustomDGraph and
    ''' CustomDGraph2 through SetNewRoot. SaveProject writes their DGraph back into the CID.
    ''' </summary>
    Private m_XConfig As CXConfigDGraph
    Private m_XLanguage As CXLanguageDGraph
    ''' <summary>
    ''' Created in the constructor and in Reset and kept across loads. Each load refills it through
    ''' LoadProxys.
    ''' </summary>
    Private m_XLanguageManager As CXLanguageManager
    Private m_LanguageTransformer As CLanguageTransformer
    ''' <summary>
    ''' Key of the last controller load, built as clientid_major_minor_revision, for example
    ''' 7_4_8_22. An equal key on the next call makes that overload return True without reloading.
    ''' </summary>
    Private m_LastProjectVersion As String = ""
    ''' <summary>
    ''' Kept from the last controller load. The rest of the class works through m_Cid.
    ''' </summary>
    Private m_app As Controller

    Private Shared m_VersionString As String = "CXConfigProject 1.1"


    ''' <summary>
    ''' Can be Nothing before any load or after Reset. It can also be non-Nothing while
    ''' IsProjectLoaded is False.
    ''' </summary>
    Public ReadOnly Property CID() As Zendelor.AddIn.DCID.CID
        Get
            Return m_Cid
        End Get
    End Property


    ''' <summary>
    ''' A second instance installs its own manager in CLanguageTransformer.gLanguageManager. That
    ''' hides the manager of any earlier instance from the transformers.
    ''' </summary>
    Public Sub New()
        Try
            CurrentFilename = ""
            CidLoaded = False
            m_Cid = Nothing
            m_XLanguageManager = New CXLanguageManager
            CLanguageTransformer.gLanguageManager = m_XLanguageManager
            m_LastProjectVersion = ""

        Catch ex As Exception
            ' Only a failure with an inner exception gets the stack trace appended to the message.
            ' The original exception is kept as the inner exception in both cases.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears the CID, file name and version key and installs a new, empty language manager.
    ''' m_XConfig and m_XLanguage are left as they are, so XConfig and XLanguage still return the
    ''' old wrappers until the next load.
    ''' </summary>
    Public Sub Reset()
        Try
            CurrentFilename = ""
            CidLoaded = False
            m_Cid = Nothing
            m_XLanguageManager = New CXLanguageManager
            CLanguageTransformer.gLanguageManager = m_XLanguageManager
            ' Emptying the key makes the next controller load rebuild even when the version is
            ' unchanged.
            m_LastProjectVersion = ""

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes the client on the CID's control. With no project loaded, the getter yields
    ''' an empty string and the setter has no effect.
    ''' </summary>
    Public Property ClientName() As String
        Get
            ' CidLoaded is the guard, so a CID kept after a refused or failed load is not touched
            ' here.
            If CidLoaded = True Then
                Return m_Cid.Control.Client
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            If CidLoaded = True Then
                m_Cid.Control.Client = value
            End If
        End Set
    End Property

    Public ReadOnly Property LanguageManager() As CXLanguageManager
        Get
            Return m_XLanguageManager
        End Get
    End Property

    ''' <summary>
    ''' A wrapper set here is what SaveProject writes into the CID when SaveXConfig is True.
    ''' </summary>
    Public Property XConfig() As CXConfigDGraph
        Get
            Try
                Return m_XConfig
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As CXConfigDGraph)
            Try
                m_XConfig = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' A wrapper set here is what SaveProject writes into the CID when SaveXLanguage is True.
    ''' ResetLanguage also loads proxies from it.
    ''' </summary>
    Public Property XLanguage() As CXLanguageDGraph
        Get
            Try
                Return m_XLanguage
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As CXLanguageDGraph)
            Try
                m_XLanguage = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the controller has no config or no CID, or for a client database with
    ''' client id 0. Returns True without rebuilding when the version key matches the previous call,
    ''' and otherwise rebuilds both graphs and reloads the language proxies.
    ''' </summary>
    Public Function LoadProject(ByVal App As Controller) As Boolean
        Dim Filename As String = ""
        Try
            LoadProject = False
            m_app = App
            If Not m_app.Config Is Nothing Then
                ' m_Cid takes the controller's CID before any checks, so it stays set even when
                ' the method returns False.
                m_Cid = m_app.Config.CID
                If Not m_Cid Is Nothing Then
                    ' A client database with id 0 is refused and any earlier load is cleared, while
                    ' m_Cid already holds the controller's CID.
                    If m_app.Config.ClientDbExists = True AndAlso m_app.Config.ClientId = 0 Then
                        ClearXConfig()
                        CidLoaded = False
                        m_LastProjectVersion = ""
                        Return False
                    End If

                    ' Set before the graphs are built. If a later step throws, CidLoaded stays
                    ' True while the wrappers may be partly set up.
                    CidLoaded = True
                    If m_app.Config.ClientDbExists Then
                        ' With a client database and client id 7 at version 4.8.22, the key
                        ' becomes 7_4_8_22. Without a client database it becomes 0_4_8_22.
                        Filename = m_app.Config.ClientId & "_"
                    Else
                        Filename = "0" & "_"
                    End If
                    Filename = Filename & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision

                    ' jede Clienten-DB hat eigene Config
                    If m_app.Config.ClientDbExists = True AndAlso m_app.Config.ClientId = 0 Then
                        m_LastProjectVersion = Filename
                        ClearXConfig()
                        CidLoaded = False
                        Return False
                    End If

                    ' The key holds both client id and full version, so a change of client or of
                    ' any version part forces a full reload.
                    If Filename = m_LastProjectVersion Then
                        ' Its the same project version as before - do nothing and return to caller"
                        LogMessage("LoadProject", "Project is again the same version, do nothing " & Filename, False, ELogMsgCategory.crMsgDebug)
                        Return True
                    End If

                    'NEW
                    CustomDGraph = m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode)
                    m_XConfig = New CXConfigDGraph
                    If CustomDGraph Is Nothing Then
                        CustomDGraph = DXBooster.ObjectFactory.CreateDGraph()
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = m_XConfig.DGraph
                        LogMessage("LoadProject", "No Config in Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision, False, ELogMsgCategory.crMsgDebug)
                    Else
                        LogMessage("LoadProject", "Config in Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision, False, ELogMsgCategory.crMsgDebug)
                    End If
                    Dim msg As String = ""
                    ' msg only collects output from SetNewRoot and is emptied before the language
                    ' graph is set up.
                    m_XConfig.SetNewRoot(CustomDGraph, msg)

                    'NEW
                    CustomDGraph2 = m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode)
                    m_XLanguage = New CXLanguageDGraph
                    If CustomDGraph2 Is Nothing Then
                        CustomDGraph2 = DXBooster.ObjectFactory.CreateDGraph()
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = m_XLanguage.DGraph
                        LogMessage("LoadProject", "No language settings in Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision, False, ELogMsgCategory.crMsgDebug)
                    Else
                        LogMessage("LoadProject", "Language settings in Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision, False, ELogMsgCategory.crMsgDebug)
                    End If
                    msg = ""
                    m_XLanguage.SetNewRoot(CustomDGraph2, msg)

                    ' These starting values are passed to ReturnKeyValue, which is given the
                    ' chance to replace them from the config graph root.
                    Dim IsoCode As String = "DE"
                    Dim LanguageDynamic As String = "TRUE"
                    Dim KeyType As String = "STRING"

                    m_XConfig.ReturnKeyValue("", "Language", KeyType, IsoCode)
                    ' KeyType is switched before the second lookup, so Language is read as STRING
                    ' and Language_Dynamic as BOOLEAN.
                    KeyType = "BOOLEAN"
                    m_XConfig.ReturnKeyValue("", "Language_Dynamic", KeyType, LanguageDynamic)
                    ' Only a case-insensitive FALSE passes False to LoadProxys. Any other text,
                    ' including the starting TRUE, passes True.
                    If LanguageDynamic.ToUpper = "FALSE" Then
                        m_XLanguageManager.LoadProxys(IsoCode, m_XLanguage, False)
                    Else
                        m_XLanguageManager.LoadProxys(IsoCode, m_XLanguage, True)
                    End If

                    ' Stored only after the graphs and texts are loaded. If a step throws, a
                    ' repeat call with the same key loads again.
                    m_LastProjectVersion = Filename

                    Return True
                End If
            End If

            ' Reached only when the controller's config or its CID is Nothing.
            LoadProject = False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Loads a CID from a file and always rebuilds, leaving m_LastProjectVersion untouched. A load
    ''' error returns False with a message instead of throwing. FSLoad only drops the file name from
    ''' the messages. The proxies are always loaded with True, with no Language_Dynamic lookup.
    ''' </summary>
    Public Function LoadProject(ByVal Filename As String, ByRef msg As String, ByVal FSLoad As Boolean) As Boolean
        Try

            m_Cid = Nothing
            ' m_Cid is replaced before loading. If LoadFromFile throws, m_Cid is the new empty
            ' CID and CidLoaded is cleared, while CurrentFilename keeps its previous value.
            m_Cid = DXBooster.ObjectFactory.CreateCID()
            Try
                m_Cid.LoadFromFile(Filename, EPersistFormat.ePFUnspecified)
            Catch ex As Exception
                CidLoaded = False
                msg = "Project could not be loaded"
                ' With FSLoad False, a failure reads for example "Project c:\Jalnevo\x.zip could
                ' not be loaded".
                If Not FSLoad Then msg = "Project " & Filename & " could not be loaded"
                Return False
            End Try

            CurrentFilename = Filename
            CidLoaded = True
            ' msg is also passed to both SetNewRoot calls below, which may change the text the
            ' caller finally receives.
            msg = "Project loaded"
            If Not FSLoad Then msg = "Project " & Filename & " loaded"

            'NEW
            CustomDGraph = m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode)
            m_XConfig = New CXConfigDGraph
            If CustomDGraph Is Nothing Then
                CustomDGraph = DXBooster.ObjectFactory.CreateDGraph()
                m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = m_XConfig.DGraph
            End If
            m_XConfig.SetNewRoot(CustomDGraph, msg)

            'NEW
            CustomDGraph2 = m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode)
            m_XLanguage = New CXLanguageDGraph
            If CustomDGraph2 Is Nothing Then
                CustomDGraph2 = DXBooster.ObjectFactory.CreateDGraph()
                m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = m_XLanguage.DGraph
            End If
            m_XLanguage.SetNewRoot(CustomDGraph2, msg)


            ' Only the Language key is read here, so a stored Language_Dynamic value has no effect
            ' on this path.
            Dim KeyType As String = "STRING"
            Dim IsoCode As String = "DE"

            m_XConfig.ReturnKeyValue("", "Language", KeyType, IsoCode)
            m_XLanguageManager.LoadProxys(IsoCode, m_XLanguage, True)


            ' Returns True even if SetNewRoot left a message in msg. Only exceptions after the
            ' file load come back as ApplicationException.
            Return True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Reloads the proxies for another ISO code from the current language wrapper. m_XLanguage is
    ''' set only after a successful load.
    ''' </summary>
    Public Sub ResetLanguage(ByVal IsoCode As String)
        Try
            m_XLanguageManager.LoadProxys(IsoCode, m_XLanguage, True)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing before the first load. The controller overload calls this when it refuses
    ''' client id 0.
    ''' </summary>
    Public Sub ClearXConfig()
        Try
            If m_XConfig Is Nothing Then
                Exit Sub
            End If
            m_XConfig.ClearXConfig()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing before the first load and otherwise clears the language wrapper's contents.
    ''' </summary>
    Public Sub ClearXLanguage()
        Try
            If m_XLanguage Is Nothing Then
                Exit Sub
            End If
            m_XLanguage.ClearXLanguage()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Friend, so only callers in this assembly can clear the proxies. A missing manager is
    ''' skipped.
    ''' </summary>
    Friend Sub PrepareOnExit()
        Try
            If m_XLanguageManager Is Nothing Then
                Exit Sub
            End If
            m_XLanguageManager.ClearProxy()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    'FSProject          On Floppy Disk
    'SaveinJalnevo       - im Projekt Verzeichnis
    'beides auch   "Update"

    Public Function SaveProject(ByVal LastFileName As String, ByRef msg As String, ByVal SaveXConfig As Boolean, ByVal FSProject As Boolean, ByVal SaveXLanguage As Boolean, _
                                Optional ByVal Deploy As Boolean = False) As Boolean
        ' The normal branch saves a zip with the revision raised by one in the folder of
        ' LastFileName and moves the previous revision's zip to a backup folder. The FS branch
        ' writes LastFileName itself in INF format and, unless Deploy is set, also a numbered zip.
        ' LastFileName is ByVal, so the caller learns the new name only through msg and
        ' CurrentFilename.
        Try
            'Save new CID and update local dgraph
            Dim path As String
            Dim filepath As String
            Dim filespace As String
            Dim hfilename As String
            Dim Filename As String

            ' filepath and filespace are both cut to the folder of LastFileName. filepath names
            ' the saved files, and filespace is the base of the backup folder.
            filepath = LastFileName
            ' gegeben "c:\Jalnevo\4_8_22.zip"
            ' ==> Bestimmung des Verzeichnisses, in dem die Datei liegt
            ' "c:\Jalnevo"

            If FSProject = False Then

                'gespeicherte Datei Space holen"
                ' z.B. "c:\Jalnevo\4_8_22.zip"
                If InStr(filepath, "\") > 0 Then
                    ' Strips characters from the end until the value ends in "\", so
                    ' "c:\Jalnevo\4_8_22.zip" becomes "c:\Jalnevo\". The loop only runs when a
                    ' backslash exists, so it always stops; without one the value stays whole.
                    While Right(filepath, 1) <> "\"
                        filepath = Left(filepath, Len(filepath) - 1)
                    End While
                End If

                ' A LastFileName with no backslash stays whole in both, so the new file name is
                ' appended straight to it.
                filespace = LastFileName
                ' "c:\Jalnevo\4_8_22.zip"
                If InStr(filespace, "\") > 0 Then
                    While Right(filespace, 1) <> "\"
                        filespace = Left(filespace, Len(filespace) - 1)
                    End While
                    ' "c:\Jalnevo\"
                End If

                ' Verzeichnis, in das die "automatischen Backups" der Config-Dateien gehen sollen
                path = filespace
                ' The comparison ignores case. For "c:\Jalnevo\", Len - 8 drops "Jalnevo\", so the
                ' backup folder goes beside the Jalnevo folder instead of inside it.
                If UCase(Right(path, 9)) = "\JALNEVO\" Then
                    path = Left(path, Len(path) - 8) & "\SPAPConfigEditor\"
                    ' "c:\" & "\SPAPConfigEditor\"
                Else
                    path = path & "\SPAPConfigEditor\"
                    ' "c:\Jalnevo" & "\SPAPConfigEditor\"
                End If

                ' The backup folder is created before the CidLoaded check, so it appears even when
                ' nothing is saved.
                If Not My.Computer.FileSystem.DirectoryExists(path) Then My.Computer.FileSystem.CreateDirectory(path)
                ' msg is emptied here, so on success it ends up holding the save text and
                ' otherwise the no-project text.
                msg = ""
                SaveProject = False
                If CidLoaded = True Then
                    Filename = ""

                    ' An unchecked option stores Nothing in the node of the in-memory CID too. The
                    ' node then stays empty in this CID until a later save with the option set or
                    ' a new load.
                    If SaveXConfig = True Then
                        'NEW
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = m_XConfig.DGraph
                    Else
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = Nothing
                    End If

                    If SaveXLanguage = True Then
                        'NEW
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = m_XLanguage.DGraph
                    Else
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = Nothing
                    End If

                    ' c:\Jalnevo\4.8.24
                    Filename = filepath & "Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision & ".zip"
                    hfilename =      path & "BackupJalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision & ".zip"

                    ' The revision is raised in the loaded CID in memory before saving, so the new
                    ' file becomes Jalnevo_4_8_23.zip. If SaveToFile then throws, the raised
                    ' revision stays.
                    m_Cid.Control.CurrentVersion.Revision = m_Cid.Control.CurrentVersion.Revision + 1

                    '"C:\Jalnevo\Jalnevo_4_9_22.zip"
                    LastFileName = filepath & "Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision & ".zip"
                    ' The craz format is used for the numbered zip, while the FS branch uses INF
                    ' for its main file.
                    m_Cid.SaveToFile(LastFileName, EPersistFormat.ePFCraz)

                    msg = "Project saved as version " & LastFileName
                    CurrentFilename = LastFileName
                    ' The old backup is deleted first because FileInfo.MoveTo throws when the
                    ' target exists. Errors in either step are swallowed, so the save still
                    ' returns True.
                    Try
                        Dim objFileCid As IO.FileInfo
                        objFileCid = New System.IO.FileInfo(hfilename)
                        If objFileCid.Exists = True Then objFileCid.Delete()
                    Catch ex As Exception
                    End Try
                    ' The file is moved only if a zip with the old revision's name exists in that
                    ' folder. Otherwise no backup is made.
                    Try
                        Dim objFileCid As IO.FileInfo
                        objFileCid = New System.IO.FileInfo(Filename)
                        If objFileCid.Exists = True Then objFileCid.MoveTo(hfilename)
                    Catch ex As Exception
                    End Try
                    SaveProject = True
                Else
                    msg = "No project is loaded!"
                End If
            Else
                'FS Version speichern - this ist die Vorlage fuer Erstinstallationen)

                SaveProject = False
                ' save in temp file
                If CidLoaded = True Then
                    ' Filespace and filespace are the same variable, since Visual Basic names
                    ' ignore case.
                    Filespace = LastFileName
                    If InStr(filespace, "\") > 0 Then
                        While Right(filespace, 1) <> "\"
                            filespace = Left(filespace, Len(filespace) - 1)
                        End While
                    End If
                    ' The cache file beside LastFileName is removed before saving, and any error,
                    ' such as a locked file, is ignored.
                    Try
                        Dim objFileCid As IO.FileInfo
                        objFileCid = New System.IO.FileInfo(Filespace & "Jalnevo.xml___cache")
                        objFileCid.Delete()
                    Catch ex As Exception
                    End Try

                    ' Same node handling as the normal branch, including the effect of Nothing on
                    ' the in-memory CID.
                    If SaveXConfig = True Then
                        'NEW
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = m_XConfig.DGraph
                    Else
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_ConfigNode) = Nothing
                    End If

                    If SaveXLanguage = True Then
                        'NEW
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = m_XLanguage.DGraph
                    Else
                        m_Cid.BaseConfiguration.CustomNode(gSPCore.CID_LanguageNode) = Nothing
                    End If
                    ' With Deploy, the revision stays as it is and only the INF file is written.
                    ' msg then keeps whatever the caller passed in, since this branch never clears
                    ' it, and CurrentFilename is left unchanged.
                    If Not Deploy Then m_Cid.Control.CurrentVersion.Revision = m_Cid.Control.CurrentVersion.Revision + 1
                    m_Cid.SaveToFile(LastFileName, EPersistFormat.ePFINF)
                    If Not Deploy Then
                        ' Here msg carries only the revision number, for example "Project saved as
                        ' version 23".
                        msg = "Project saved as version " & m_Cid.Control.CurrentVersion.Revision
                        CurrentFilename = LastFileName
                        ' Also writes a numbered zip with the raised revision: revision 22 in
                        ' folder "c:\FS\" gives "c:\FS\Jalnevo_4_8_23.zip". CurrentFilename stays
                        ' on the INF file.
                        LastFileName = Filespace & "Jalnevo_" & m_Cid.Control.CurrentVersion.Major & "_" & m_Cid.Control.CurrentVersion.Minor & "_" & m_Cid.Control.CurrentVersion.Revision & ".zip"
                        m_Cid.SaveToFile(LastFileName, EPersistFormat.ePFCraz)
                    End If

                    ' Returns True whether or not Deploy was set, as long as the saves did not
                    ' throw.
                    SaveProject = True
                Else
                    msg = "No project is loaded!"
                End If
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reports only the flag, so a non-Nothing CID property does not imply a loaded project.
    ''' </summary>
    Public Function IsProjectLoaded() As Boolean
        Try
            Return CidLoaded
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ' public function for error pattern
    Public Function ErrorPattern(ByVal Index As Integer, ByVal Comment As String) As CLanguageTransformer
        ' Forwards to the current manager. After Reset that is a new manager with no proxies
        ' loaded until the next load.
        Try
            Return m_XLanguageManager.ErrorPattern(Index, Comment)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ' public function for custom pattern
    Public Function CustomPattern(ByVal Index As Integer, ByVal Comment As String) As CLanguageTransformer
        ' Forwards to the current manager, with the same Reset caveat as ErrorPattern.
        Try
            Return m_XLanguageManager.CustomPattern(Index, Comment)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Unlike the pattern methods, Index is a String here and is passed through unchanged.
    ''' </summary>
    Public Function Headings(ByVal Index As String, ByVal Comment As String) As String
        Try
            Return m_XLanguageManager.Headings(Index, Comment)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lets callers test for an index before calling ErrorPattern.
    ''' </summary>
    Public Function ContainsErrorPattern(ByVal Index As Integer) As Boolean
        Try
            Return m_XLanguageManager.ContainsErrorPattern(Index)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies the manager's current and default language into the ByRef arguments. Returns True
    ''' unless reading them throws.
    ''' </summary>
    Public Function GetLanguageSettings(ByRef CurrentLanguage As String, ByRef DefaultLanguage As String) As Boolean
        Try
            CurrentLanguage = m_XLanguageManager.CurrentLanguage
            DefaultLanguage = m_XLanguageManager.DefaultLanguage
            Return True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Msg is ByVal here, so any change the manager makes to it never reaches the caller.
    ''' </summary>
    Public Function PatternUpdate(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal Msg As String) As Boolean
        Try
            Return m_XLanguageManager.PatterUpdate(SuperDoc, Result, Msg)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes the document and property name straight to the manager and returns its result.
    ''' </summary>
    Public Function PatternClearStorageProperty(ByVal SuperDoc As SuperDoc, ByVal PropertyName As String) As Boolean
        Try
            Return m_XLanguageManager.PatternClearStorageProperty(SuperDoc, PropertyName)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes all arguments unchanged to the manager and returns its result.
    ''' </summary>
    Public Function PatternStore2DocProperty(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal PropertyName As String, ByVal Key As String, ByVal Message As CLanguageTransformer) As Boolean
        Try
            Return m_XLanguageManager.PatternStore2DocProperty(SuperDoc, Result, PropertyName, Key, Message)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Msg and AppliedMsg are ByRef in both this method and the call, so values set by the manager
    ''' flow back to the caller.
    ''' </summary>
    Public Function PatternLoadFromDocProperty(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal PropertyName As String, ByVal Key As String, ByRef Msg As CLanguageTransformer, ByRef AppliedMsg As String) As Boolean
        Try
            Return m_XLanguageManager.PatternLoadFromDocProperty(SuperDoc, Result, PropertyName, Key, Msg, AppliedMsg)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

End Class
End Namespace
