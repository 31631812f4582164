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
                cp.SetValue("Queue", "X4DTest")
            End Using
            ' the project's document model: the free text on the sheets, the recognition result on the documents
            Directory.CreateDirectory(Path.Combine(Root, "Config"))
            File.WriteAllText(Path.Combine(Root, "Config", "Config.xml"),
                "<Config><DocLevels Count=""4"">" &
                "<Level Index=""0""><Property Name=""FFreeText"" VarType=""8209""/><Property Name=""FDocText"" VarType=""8209""/></Level>" &
                "<Level Index=""1""><Property Name=""SplitOut"" VarType=""11""/><Property Name=""SplitTag""/><Property Name=""WFParam3""/><Property Name=""SPMsg""/></Level><Level Index=""2""/>" &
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

    ''' <summary>Loads the batch as the current job of a component in the given role (a profile of its own on the same store),
    ''' as the engine does before it calls the package; the package works with that component while the job runs.</summary>
    Friend Shared Function LoadJob(ByVal Role As String, ByVal Batch As Zendelor.AddIn.DCore.SuperDoc) As Zendelor.AddIn.DCore.Controller
        Dim Ctl As Zendelor.AddIn.DCore.Controller = If(Role = "Server", App(), Component(Role, Nothing))
        App().SendJob("X4DTest", Batch, 0)
        Assert.True(Ctl.GetJob())
        BRAROZO.X4D.SPAP.AccPayGlobals.CoreApplication = Ctl
        Return Ctl
    End Function

    ''' <summary>A connected component in the given role (a profile of its own on the same store) with its component object, as the engine attaches it.</summary>
    Friend Shared Function Component(ByVal Role As String, ByVal ComponentObject As Object) As Zendelor.AddIn.DCore.Controller
        Using cp As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Zendelor\Jalnevo\DCore\Profiles\" & Role & "\X4DTest\ConnectorProfile")
            cp.SetValue("Root", Root)
            cp.SetValue("Queue", "X4DTest")
        End Using
        Dim Core As New Zendelor.DCore.Interop.ControllerClass()
        Core.Attach(Role & "\X4DTest", ComponentObject)
        Core.Connect()
        Return New Zendelor.AddIn.DCore.Controller(Core)
    End Function

    ''' <summary>Ends the job as the engine does after the package's commit handler; the package works with the process's controller again.</summary>
    Friend Shared Sub CommitJob(ByVal Ctl As Zendelor.AddIn.DCore.Controller)
        Ctl.CommitJob()
        BRAROZO.X4D.SPAP.AccPayGlobals.CoreApplication = App()
    End Sub
End Class
