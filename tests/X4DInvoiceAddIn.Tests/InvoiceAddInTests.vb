Imports Microsoft.Win32
Imports Zendelor.AddIn
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.DCID.Interop
Imports Zendelor.DCore.Interop
Imports Zendelor.LibDGraph2.Interop

Public Class InvoiceAddInTests

    ''' <summary>
    ''' The engine controller loads the invoice add-in through the add-in manager; the add-in connects 035's
    ''' Context_AccPay when it starts, which the runtime's licence (none here) refuses.
    ''' </summary>
    <Fact>
    Public Sub LoadingTheInvoiceAddIn_IsRefusedWithoutTheContextAccPayLicence()
        Dim root As String = Path.Combine(Path.GetTempPath(), "invoiceaddin-" & Guid.NewGuid().ToString("N"))
        ' Mono keeps its registry under MONO_REGISTRY_PATH, so the profile written below lands
        ' inside root and is deleted with it.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(root, "registry"))
        ' Profile Server\InvoiceAddInTests, the name attached below, with its root at the
        ' temporary folder.
        Using cp As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Zendelor\Jalnevo\DCore\Profiles\Server\InvoiceAddInTests\ConnectorProfile")
            cp.SetValue("Root", root)
        End Using
        Directory.CreateDirectory(Path.Combine(root, "Config", "UserTables"))
        File.WriteAllText(Path.Combine(root, "Config", "UserTables", "VSTADebugging.xml"), "<Table />")
        Dim ctr As New ControllerClass()
        ctr.Attach("Server\InvoiceAddInTests")
        ctr.Connect()
        Try
            Dim cid As CID = New CIDClass()
            cid.DocumentTemplates.Create("Invoice")
            cid.Documents.Create("InvoiceWithPositions", "Invoice")
            ' The add-in assembly is deployed under AddIns\DataScript\Invoice, matching the type
            ' and document class of the entry saved below. The folder is new, so File.Copy finds
            ' no file to clash with.
            Dim deployed As String = Path.Combine(root, "AddIns", "DataScript", "Invoice", "X4DInvoiceAddIn.dll")
            Directory.CreateDirectory(Path.GetDirectoryName(deployed))
            File.Copy(GetType(DataScriptApp).Assembly.Location, deployed)
            Dim repository As New DGraphClass()
            Dim entry As New AddInEntry(EAddInType.DataScript, "Invoice")
            entry.SaveToCustomNode(repository.Root.CreateChild("AddIns"))
            cid.BaseConfiguration.set_CustomNode("VSTA", repository)
            ctr.Config.CID = cid

            Dim manager As Zendelor.AddIn.AddInManager.AddInManager = Interaction.CreateObject("Zendelor.AddIn.AddInManager")
            ' Points the storage manager at the same AddIns folder the assembly was copied into.
            CType(manager.StorageManager, StorageManager).AddInDirectory = Path.Combine(root, "AddIns")
            manager.Connect(ctr)
            ' Loading must throw. ThrowsAny accepts any exception type, so only the message is
            ' checked for the licence refusal.
            Dim refusal As Exception = Assert.ThrowsAny(Of Exception)(Sub() manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1))
            Assert.Contains("No license Context_AccPay found", refusal.Message)
            manager.CleanUp()
        Finally
            ctr.Disconnect()
            ' Deleting root is best effort: an IOException, for example from a file still in use,
            ' is ignored so it does not replace the test's own outcome.
            Try
                Directory.Delete(root, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub

End Class
