Imports BRAROZO.X4D.SPAP

Public Class ConfigTests

    <Fact>
    Public Sub ProjectScriptsSetAndReadConfigurationValues()
        BehindTheCheck.App()
        Dim AccPay = AccPayGlobals.Globals.SPAP
        ' Set reports success with True. The Get that follows returns the stored AT, not its
        ' default, while a key never set returns the default passed in.
        Assert.True(AccPay.SetConfigValueString("Context:TestCountry", "AT"))
        Assert.Equal("AT", AccPay.GetConfigValueString("Context:TestCountry", "DE"))
        Assert.Equal("DE", AccPay.GetConfigValueString("Context:NoSuchKey", "DE"))
        Assert.True(AccPay.SetConfigValueBoolean("Context:TestFlag", True))
        Assert.True(AccPay.GetConfigValueBoolean("Context:TestFlag", False))
    End Sub

    <Fact>
    Public Sub AProjectFileThatCannotBeReadLeavesNoProjectLoaded()
        BehindTheCheck.App()
        ' a project object makes its language manager the one every message uses: the package's own is put back
        Dim LanguageManager = CLanguageTransformer.gLanguageManager
        Try
            Dim Project As New CXConfigProject
            Dim Msg As String = ""
            Dim File As String = IO.Path.Combine(Host.Root, "Jalnevo_4_8_22.zip")
            ' A file written into the temporary root gives LoadProject something it can open
            ' before the missing file is tried. That way the loaded state is known to be true
            ' beforehand.
            DXBooster.ObjectFactory.CreateCID().SaveToFile(File, Zendelor.AddIn.LibDGraph2.EPersistFormat.ePFCraz)
            Assert.True(Project.LoadProject(File, Msg, False))
            Assert.True(Project.IsProjectLoaded())
            ' a file that is not there: no project is loaded, so none is saved in its name
            Assert.False(Project.LoadProject(File & ".missing", Msg, False))
            Assert.False(Project.IsProjectLoaded())
        Finally
            ' This is restored in Finally, so a failing assert does not leave later tests running
            ' with the project's language manager.
            CLanguageTransformer.gLanguageManager = LanguageManager
        End Try
    End Sub

    <Fact>
    Public Sub TheSupportConfigurationWithAnItemSerializes()
        Dim Config As New CSupportConfig
        Config.Add("Context:TestCountry", "DE", "AT", "String", "String", "", "", True)
        Dim Stream As New IO.MemoryStream
        Dim Formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' BinaryFormatter throws if any object in the graph cannot be serialized, so this round
        ' trip covers the configuration and its item. The third argument given to Add comes back
        ' as ConfigValue.
        Formatter.Serialize(Stream, Config)
        Stream.Position = 0
        Assert.Equal("AT", DirectCast(Formatter.Deserialize(Stream), CSupportConfig).SelectItems()(0).ConfigValue)
    End Sub

End Class
