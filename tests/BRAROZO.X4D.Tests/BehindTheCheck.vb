Imports BRAROZO.X4D.SPAP

' one package per process, as in the engine: the tests share its globals and the forms' message loop, so they run one by one
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The package as Context_AccPay.Reset leaves it once the licence check has passed. The runtime grants no licence, so
''' GetInstance is refused at the check; the tests then set up what Reset sets up behind it, in the same order.
''' </summary>
Friend Module BehindTheCheck

    Private m_Ready As Boolean
    ''' <summary>Why GetInstance refused the package.</summary>
    Friend Refusal As Exception

    Friend Function App() As Zendelor.AddIn.DCore.Controller
        SyncLock Host.Root
            Dim Ctl As Zendelor.AddIn.DCore.Controller = Host.App()
            If Not m_Ready Then
                Try
                    Context_AccPay.GetInstance(Ctl, New Zendelor.AddIn.ObjectFactory(Ctl))
                Catch ex As Exception
                    Refusal = ex
                    ' refused at the licence check: Globals.SPAP is the instance, the controller and object factory are set
                End Try
                AccPayGlobals.gCatDB = Ctl.Utilities.CATDatabase
                AccPayGlobals.gContextEngine = DXBooster.ObjectFactory.GetContextEngine
                AccPayGlobals.gFieldMapping = New CFieldMapping_AccPay
                ' the engine's mapping as its Reset makes it once its own licence check has passed
                AccPayGlobals.gFieldMapping.ContextFieldMapping = New Zendelor.AddIn.DContext.CFieldMapping(New DContextEngine.CFieldMapping())
                AccPayGlobals.gFieldMapping.SetDefaultFieldMapping(1)
                ' and the engine's database mapping as its Reset makes it (Context.DatabaseMapping reads ContextGlobals.gDatabaseMapping)
                Dim Engine = GetType(DContextEngine.Context).Assembly
                Engine.GetType("DContextEngine.ContextGlobals").GetField("gDatabaseMapping", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).SetValue(Nothing, Activator.CreateInstance(GetType(DContextEngine.CDatabaseMapping), True))
                AccPayGlobals.gDatabaseMapping = New CDatabaseMapping_AccPay(AccPayGlobals.gContextEngine)
                AccPayGlobals.gDatabaseMapping.SetDefaultDatabaseMapping(1)
                AccPayGlobals.gSPCore = New SPCore.SPCore(Ctl, DXBooster.ObjectFactory, AccPayGlobals.gContextEngine, AccPayGlobals.gFieldMapping, AccPayGlobals.gDatabaseMapping)
                AccPayGlobals.gSPCore.CID_ConfigNode = "XConfig_AP_6"
                AccPayGlobals.gSPCore.CID_LanguageNode = "XLanguage_AP_6"
                AccPayGlobals.gDBooster = New DXBooster
                AccPayGlobals.gDBooster.Connect(Ctl, AccPayGlobals.gContextEngine)
                AccPayGlobals.gBooster = AccPayGlobals.gDBooster.XBooster
                AccPayGlobals.gRegionMessages = New CRegionMessages
                AccPayGlobals.Globals.SPAP.FingerprintMapping = New CFingerprintMapping
                AccPayGlobals.Globals.SPAP.VisitedRegions = New BRAROZO.ALRITO.SPAP.CVisitedRegions
                ' and what the first batch start (OnJobEnter_CheckConfigAndAllocate) reads: the project's configuration (XConfig_AP_6)
                AccPayGlobals.Globals.SPAP.Config = SPAPConfigReader.readSPAPConfig(AccPayGlobals.gBooster, AccPayGlobals.gFieldMapping)
                AccPayGlobals.gFieldMapping.ConsiderEnabledFields(AccPayGlobals.Globals.SPAP.Config)
                CRegionTagManager.Regionname = AccPayGlobals.Globals.SPAP.Config.gl_RegionNameMessages
                ' the training of the creditor id field, as SPAPCore sets it from the configuration
                AccPayGlobals.gTraining = New SPTraining(AccPayGlobals.Globals.SPAP.Config.EnabledFields, AccPayGlobals.gBooster.GetXConfigValueString("Context:TrainingReferenceField", AccPayGlobals.gFieldMapping.CreditorId, "Training reference field", "1"))
                AccPayGlobals.gFieldMapping.MainEntityId = AccPayGlobals.gTraining.referenceField
                AccPayGlobals.gBooster.RegionName_TrainingId = AccPayGlobals.gTraining.referenceField
                m_Ready = True
            End If
            Return Ctl
        End SyncLock
    End Function

    ''' <summary>A recognition result with the named fields and their texts.</summary>
    Friend Function NewRid(ParamArray NamesAndTexts As String()) As Zendelor.AddIn.DRID.RID
        Dim Rid As Zendelor.AddIn.DRID.RID = DXBooster.ObjectFactory.CreateRID()
        Rid.Name = "Invoice"
        ' the document definition's field that keeps the messages of the other fields
        Rid.Regions.Create(AccPayGlobals.Globals.SPAP.Config.gl_RegionNameMessages, Zendelor.AddIn.DRID.ERegionType.riField)
        For i As Integer = 0 To NamesAndTexts.Length - 1 Step 2
            If NamesAndTexts(i) = "" OrElse Rid.Regions.ItemExists(NamesAndTexts(i)) Then Continue For ' not mapped in this project
            Dim Fld = Rid.Regions.Create(NamesAndTexts(i), Zendelor.AddIn.DRID.ERegionType.riField).ToField()
            Fld.Value.Text = NamesAndTexts(i + 1)
            ' a value the extraction found and validated
            If NamesAndTexts(i + 1) <> "" Then Fld.State = Zendelor.AddIn.DRID.EState.riValidated
        Next
        Return Rid
    End Function

End Module
