' Declares private fields of a partial form: start position, command-line mode, calling form, test
' settings and execute flag.
Namespace SPAP
Public Partial Class SplForm
    Dim m_iOnLoadStartPos As Int32

    Private m_Mode As CmdLineMode

    Private m_CallingForm As Form

    Private m_TestTemplate As String
    Private m_TestObjectName As String
    Private m_TestFunction As MainWorkToDo

    Private m_Execute As Boolean


End Class
End Namespace
