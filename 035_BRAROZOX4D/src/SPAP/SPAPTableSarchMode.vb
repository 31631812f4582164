' Keeps a table-search mode at creditor, batch and project level and resolves which one applies.
' GetMode takes the creditor level if set, else the batch level, else the project level, which
' starts as TS_On. The ReadConfig_ methods fill the levels by parsing strings through
' GetEnumFromString, and both GetMode and ReadConfig_CreditorLevel read the global enabled-field
' settings at call time.
Namespace SPAP

Friend Class SPAPTableSarchMode
    Public Enum Mode
        TS_NotSet = -1
        TS_Off = 0
        TS_On = 1
        TS_OffImproveFooter = 2
    End Enum

    Private _CreditorLevel As Mode = Mode.TS_NotSet
    Private _BatchLevel As Mode = Mode.TS_NotSet
    Private _ProjectLevel As Mode = Mode.TS_On

    Public ReadOnly Property CreditorLevel() As Mode
        Get
            Return _CreditorLevel
        End Get
    End Property

    Public ReadOnly Property BatchLevel() As Mode
        Get
            Return _BatchLevel
        End Get
    End Property

    Public ReadOnly Property ProjectLevel() As Mode
        Get
            Return _ProjectLevel
        End Get
    End Property

    ''' <summary>
    ''' Example: creditor level unset and batch level read from "N" gives TS_OffImproveFooter. TS_On
    ''' is downgraded to TS_OffImproveFooter when the position table field is disabled, and
    ''' TS_NotSet can still come back if the project level was parsed from an unrecognised string.
    ''' </summary>
    Public Function GetMode() As Mode
        Dim tableSearchMode As Mode = Mode.TS_NotSet

        If _CreditorLevel <> Mode.TS_NotSet Then
            tableSearchMode = _CreditorLevel
        ElseIf BatchLevel <> Mode.TS_NotSet Then
            tableSearchMode = _BatchLevel
        Else
            tableSearchMode = _ProjectLevel
        End If

        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled And tableSearchMode = Mode.TS_On Then
            tableSearchMode = Mode.TS_OffImproveFooter
        End If
        Return tableSearchMode
    End Function

    ''' <summary>
    ''' Leaves the creditor level unchanged when running without a database, when CreditorId is
    ''' disabled, or when the master data has no creditor table-search table; otherwise the
    ''' looked-up value replaces it.
    ''' </summary>
    Public Sub ReadConfig_CreditorLevel(ByVal Result As Zendelor.AddIn.DRID.RID)
        If AccPayGlobals.Globals.SPAP.Config.gl_Databaseless Or Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then Exit Sub
        Dim cid As Zendelor.AddIn.DCID.CID = CoreApplication.Config.CID
        If Not App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.CreditorTableSearch.Name) Then Exit Sub
        Dim TableSearchValue As String = Utils.Creditor.LookupCreditorTableSearchValue(Result, gBooster)
        _CreditorLevel = GetEnumFromString(TableSearchValue)
    End Sub

    Public Sub ReadConfig_BatchLevel(ByVal tableSearchValue As String)
        _BatchLevel = GetEnumFromString(tableSearchValue)
    End Sub

    Public Sub ReadConfig_ProjectLevel(ByVal tableSearchValue As String)
        _ProjectLevel = GetEnumFromString(tableSearchValue)
    End Sub

    ''' <summary>
    ''' Only spaces are trimmed before upper-casing: " y " gives TS_On, "2" gives
    ''' TS_OffImproveFooter, while "1" followed by a tab and any other unmatched text give
    ''' TS_NotSet. A null argument throws on Trim.
    ''' </summary>
    Private Function GetEnumFromString(ByVal tableSearchValue As String) As Mode
        Dim searchTableValue As String = tableSearchValue.Trim(New Char() {" "c}).ToUpperInvariant()
        Select Case searchTableValue
            Case "0"
                Return Mode.TS_Off
            Case "1", "Y"
                Return Mode.TS_On
            Case "2", "N"
                Return Mode.TS_OffImproveFooter
            Case Else
                Return Mode.TS_NotSet
        End Select
    End Function

End Class
End Namespace
