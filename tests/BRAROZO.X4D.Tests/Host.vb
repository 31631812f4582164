Imports Microsoft.Win32
Imports System.IO

''' <summary>What the capture engine does around the invoice package: a store and profile of its own on the runtime stand-in, attached and connected.</summary>
Friend NotInheritable Class Host

    Friend Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "x4d-tests-" & Guid.NewGuid().ToString("N"))
    Private Shared m_Core As Zendelor.DCore.Interop.ControllerClass

    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "x4d-tests-reg-" & Guid.NewGuid().ToString("N")))
    End Sub

    ''' <summary>The controller of one connected process, as the engine hands it to the package.</summary>
    Friend Shared Function App() As Zendelor.AddIn.DCore.Controller
        SyncLock Root
        If m_Core Is Nothing Then
            Using cp As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Zendelor\Jalnevo\DCore\Profiles\Server\X4DTest\ConnectorProfile")
                cp.SetValue("Root", Root)
            End Using
            ' the project's document model: the free text on the sheets, the recognition result on the documents
            Directory.CreateDirectory(Path.Combine(Root, "Config"))
            File.WriteAllText(Path.Combine(Root, "Config", "Config.xml"),
                "<Config><DocLevels Count=""4"">" &
                "<Level Index=""0""><Property Name=""FFreeText"" VarType=""8209""/><Property Name=""FDocText"" VarType=""8209""/></Level>" &
                "<Level Index=""1""><Property Name=""SplitOut"" VarType=""11""/></Level><Level Index=""2""/>" &
                "<Level Index=""3""><Property Name=""VerifyComment"" MaxSize=""255""/></Level></DocLevels></Config>")
            m_Core = New Zendelor.DCore.Interop.ControllerClass()
            m_Core.Attach("Server\X4DTest", Nothing)
            m_Core.Connect()
            ' the capture engine hands the add-ins its context engine as the controller property AE::Context
            Dim Engine As New DContextEngine.Context()
            Try
                Engine.Connect(m_Core)
            Catch ex As ApplicationException
                ' the engine's own licence check refuses as well; it is connected up to that check
            End Try
            m_Core.set_ExtendedProperty("AE::Context", Engine)
        End If
        End SyncLock
        Return New Zendelor.AddIn.DCore.Controller(m_Core)
    End Function

End Class
