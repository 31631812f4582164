' Wraps the shared training context around one reference field, and decides when the object is
' built whether training is active. From an evaluated document it derives a training id out of
' that field's value. When the reference field is the creditor id, it can strip leading zeros and
' append the company code after a tilde. AddTrainingHandler hooks handlers into the context engine
' and the SP core so that their training-id requests get this same id, and so that a returned id
' is written back into the creditor and company code fields. RemoveTrainingHandler detaches them
' again, and most other members forward straight to DContext.Training.
Imports Zendelor.AddIn.DCore

Namespace SPAP
Friend Class SPTraining

    ''' <summary>
    ''' Stays empty when training is disabled; otherwise it holds the name of the field whose value
    ''' becomes the training id.
    ''' </summary>
    Private _referenceField As String
    Public ReadOnly Property referenceField As String
        Get
            Return _referenceField
        End Get
    End Property

    Private _trainingIsEnabled As Boolean
    Public ReadOnly Property isEnabled As Boolean
        Get
            Return _trainingIsEnabled
        End Get
    End Property

    ''' <summary>
    ''' If referenceField is not enabled, the shared context is reset to an empty anchor and
    ''' isEnabled stays False, so GetTrainingId later returns "" for every document.
    ''' </summary>
    Public Sub New(ByVal enabledField As SPAPEnabledFields, ByVal referenceField As String)
        If Not enabledField.IsEnabled(referenceField) Then
            _referenceField = ""
            Zendelor.AddIn.DContext.Training.Reset("")
            _trainingIsEnabled = False
            Return
        End If
        _referenceField = referenceField
        Zendelor.AddIn.DContext.Training.Reset(referenceField)
        _trainingIsEnabled = True
    End Sub

    ' Prüft, ob das als Referenz für das Training verwendete Feld die KReNr ist,
    ' ob also das Training auf die KReNr(CompanyCode~CreditorId) geht
    Public Function CreditorIdIsUsed() As Boolean
        ' The empty check stops a disabled instance from matching when the mapped creditor id name
        ' is itself empty.
        If _referenceField <> "" AndAlso _referenceField = AccPayGlobals.gFieldMapping.CreditorId Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Resets to the field name stored at construction, which is "" when training was disabled.
    ''' </summary>
    Public Sub Reset()
        Zendelor.AddIn.DContext.Training.Reset(referenceField)
    End Sub
    Public Sub ResetSuperDoc(ByVal DocSuperDoc As Zendelor.AddIn.DCore.SuperDoc)
        Zendelor.AddIn.DContext.Training.ResetSuperDoc(DocSuperDoc)
    End Sub

    ''' <summary>
    ''' Returns False when the document has no region for the reference field, when no training id
    ''' can be derived, or when the creditor lookup throws; the exception is swallowed, so callers
    ''' only ever see a Boolean.
    ''' </summary>
    Public Function ExistsFieldTraining(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal regionnameTrainedField As String) As Boolean
        If Not Result.Regions.ItemExists(referenceField) Then Return False
        Dim DactyloId As String = GetTrainingId(Result)
        If DactyloId = "" Then Return False
        Try
            ' The derived id, which may have the form "id~company", is passed as the creditor
            ' argument, with strict set to False.
            If ExistsFieldTrainingForCreditor(regionnameTrainedField, DactyloId, False) Then Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ' Prüft, ob ein bestimmtes Feld auf dem nächsthöheren Framework trainiert wird
    ' gibt die Trainings-ID zurück,die dem Training zugrunde liegt (Strict und NOTSTRICT). Ein Leerstring bedeutet, daß nicht trainiert wurde.
    ' Parameter Strict = True -> Es wird die TrainingId (gleiches LpNr) geliefert, auch wenn die REfId ( hier der Feldname) sich nicht gleicht. Sonst Strings leer
    Public Function IsFieldTrained(ByVal [field] As Zendelor.AddIn.DRID.Field, Optional strict As Boolean = False, Optional SheetSuperDoc As SuperDoc = Nothing) As String
        Return Zendelor.AddIn.DContext.Training.IsFieldTrained([field], strict, SheetSuperDoc)
    End Function


    Public Function TrainField(ByVal [field] As Zendelor.AddIn.DRID.Field, ByVal bRegexp As Boolean, ByVal RelativeField As String, ByVal SheetSuperDoc As SuperDoc) As String
       Return Zendelor.AddIn.DContext.Training.TrainField([field], bRegexp, RelativeField, SheetSuperDoc)
    End Function


    Public Sub DeleteFieldTraining(ByVal [field] As Zendelor.AddIn.DRID.Field, Optional ByVal SheetSuperDoc As SuperDoc = Nothing)
        Zendelor.AddIn.DContext.Training.DeleteAllTrainingsOfField(field)
    End Sub

    Public Sub DeleteFieldTrainings(ByVal [field] As Zendelor.AddIn.DRID.Field)
        Zendelor.AddIn.DContext.Training.DeleteFieldTrainings(field)
    End Sub

    Public Function ExistsFieldTrainingForCreditor(ByVal fieldName As String, ByVal CreditorId As String, Optional ByVal strict As Boolean = False) As Boolean
       Return AccPayGlobals.gContextEngine.ExistsFieldTrainingForCreditor(fieldName, CreditorId, strict)
    End Function
    Public Function CheckIfReloadFieldsAvailable(ByVal SuperDoc As SuperDoc, ByVal result As Zendelor.AddIn.DRID.RID, ByVal ReloadMode As Zendelor.AddIn.DContext.Context.ETrainingReloadMode) As Boolean
        ' Only the length of the returned collection counts: zero entries means nothing can be
        ' reloaded.
        If Zendelor.AddIn.DContext.Training.CheckIfReloadFieldsAvailableExt(SuperDoc, result, ReloadMode).Length = 0 Then Return False
        Return True
    End Function

    Public Function ReloadTrainings(DocSuperDoc As Zendelor.AddIn.DCore.SuperDoc, Result As Zendelor.AddIn.DRID.RID, TrainingAnchor As String, ReloadMode As Zendelor.AddIn.DContext.Context.ETrainingReloadMode) As String
        ' The context is reset only when its current anchor differs, so repeated reloads with the
        ' same anchor skip the reset.
        If Zendelor.AddIn.DContext.Training.Anchor <> TrainingAnchor Then Zendelor.AddIn.DContext.Training.Reset(TrainingAnchor)
        Return Zendelor.AddIn.DContext.Training.ReloadTrainings(DocSuperDoc, Result, TrainingAnchor, ReloadMode)
    End Function
    Public Sub ReloadTrainings(DocSuperDoc As Zendelor.AddIn.DCore.SuperDoc, Result As Zendelor.AddIn.DRID.RID, TrainingAnchor As String)
        ' Same anchor check as the overload above; this overload takes no reload mode and discards
        ' the reload result.
        If Zendelor.AddIn.DContext.Training.Anchor <> TrainingAnchor Then Zendelor.AddIn.DContext.Training.Reset(TrainingAnchor)
        Call Zendelor.AddIn.DContext.Training.ReloadTrainings(DocSuperDoc, Result, TrainingAnchor)
    End Sub
    'Sub die den Trainings-Eventhandler nach Beginn der Session dem AddInMain zuweist und den Ausstieg daraus regelt
    Public Sub AddTrainingHandler()
        ' Den Anstoss liefert der EventHandler im zugrundeliegende DF-Code
        ' In den letzten beiden Zeilen wird nicht nur das als Referenz verwendete Feld betrachtet
        ' sondern CompanyCode~CreditorId verwendet
        '****************************************
        ' Set ON
        '****************************************
        AddHandler AccPayGlobals.gContextEngine.GetTrainingIdEvent, New Zendelor.AddIn.DContext.GetTrainingIdEventHandler(AddressOf SpecialTrainingIDHandler)
        ' These handlers answer and update dactylogram ids in the SP core, next to the training-id
        ' request of the context engine above.
        AddHandler AccPayGlobals.gSPCore.GetDactylogramIdEvent, New SPCore.GetDactylogramIdEventHandler(AddressOf SpecialDacTrainingIDHandler)
        AddHandler AccPayGlobals.gSPCore.SetDactylogramIdEvent, New SPCore.SetDactylogramIdEventHandler(AddressOf SpecialSetDacHandler)
        'Anstoss fertig
    End Sub
    Public Sub RemoveTrainingHandler()
        ' VB matches a handler by its target object and method, so new delegates built the same
        ' way detach the handlers that this same instance added.
        RemoveHandler AccPayGlobals.gContextEngine.GetTrainingIdEvent, New Zendelor.AddIn.DContext.GetTrainingIdEventHandler(AddressOf SpecialTrainingIDHandler)
        RemoveHandler AccPayGlobals.gSPCore.GetDactylogramIdEvent, New SPCore.GetDactylogramIdEventHandler(AddressOf SpecialDacTrainingIDHandler)
        RemoveHandler AccPayGlobals.gSPCore.SetDactylogramIdEvent, New SPCore.SetDactylogramIdEventHandler(AddressOf SpecialSetDacHandler)
        'Ausstieg fertig
    End Sub
    ' liefert  zu einem ausgewerteten Dokument das Trainingskriterium. ("" falls es nicht existiert)
    Public Function GetTrainingId(ByVal Result As Zendelor.AddIn.DRID.RID) As String
        If Not _trainingIsEnabled Then Return ""
        ' Leading zeros are stripped only when the reference field is the creditor id and the
        ' configuration rejects them, and this happens before any company code is appended.
        Dim DactyloId As String = Utils.Result.GetFieldValue(Result, _referenceField)

        ' Erstmal defaultverhalten wie trainieren alt und neu
        If AccPayGlobals.Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros = False AndAlso CreditorIdIsUsed() Then DactyloId = Utils.StringUtils.RemoveLeadingZeros(DactyloId)

        ' Example: with company code appending on and leading zeros rejected, creditor "00123" and
        ' company "1000" give "123~1000"; if either part is empty the whole id becomes "", so no
        ' training applies.
        If AccPayGlobals.Globals.SPAP.Config.gl_Add_CompanyCode_To_CreditorId = True AndAlso CreditorIdIsUsed() Then  'Division "Unternehmen+Kreditornummer" verwenden
            Dim creditorCompany As String = Utils.Result.GetFieldValue(Result, AccPayGlobals.gFieldMapping.CompanyCode)
            If DactyloId = "" Or creditorCompany = "" Then
                Return ""
            Else
                Return DactyloId & "~" & creditorCompany
            End If
        End If

        Return DactyloId
    End Function

    Private Sub SpecialTrainingIDHandler(ByVal sender As Object, ByVal e As Zendelor.AddIn.DContext.GetTrainingIdArgs)
        ' Both id handlers fill TrainingId from the same GetTrainingId call, so the context engine
        ' and the SP core work with identical keys.
        e.TrainingId = GetTrainingId(e.Result)
    End Sub

    Private Sub SpecialDacTrainingIDHandler(ByVal sender As Object, ByVal e As SPCore.GetTrainingIdArgs)
        e.TrainingId = GetTrainingId(e.Result)
    End Sub

    Private Sub SpecialSetDacHandler(ByVal sender As Object, ByVal e As SPCore.SetDactylogramIdArgs)
        Dim Result As Zendelor.AddIn.DRID.RID = e.Result
        Dim creditorIdField As Zendelor.AddIn.DRID.Field = Result_GetRegion_IField(Result, AccPayGlobals.gFieldMapping.CreditorId)
        Dim companyCodeField As Zendelor.AddIn.DRID.Field = Result_GetRegion_IField(Result, AccPayGlobals.gFieldMapping.CompanyCode)
        ' Writes nothing unless both the creditor and the company code regions exist in the
        ' result.
        If IsNothing(creditorIdField) Or IsNothing(companyCodeField) Then Return

        With creditorIdField.Value
            ' The creditor field gets the event's box and sheet; in the tilde case the company
            ' code field gets the same ones, so both point at one location.
            .BoundingBox.SetCoordinates(e.Left, e.Top, e.Right, e.Bottom)
            .SetSheetRef(e.SheetIndex, 0)

            ' Reverses GetTrainingId's format: "123~1000" gives creditor "123" and company "1000".
            ' Any other number of parts, with no tilde or with several, puts the whole id into the
            ' creditor text and clears the company text, without moving the company field's
            ' position.
            Dim tmp() As String = e.DactylogramId.Split("~"c)
            If tmp.Length = 2 Then
                .Text = tmp(0)
                companyCodeField.Value.Text = tmp(1)
                companyCodeField.Value.BoundingBox.SetCoordinates(e.Left, e.Top, e.Right, e.Bottom)
                companyCodeField.Value.SetSheetRef(e.SheetIndex, 0)
            Else
                .Text = e.DactylogramId
                companyCodeField.Value.Text = ""
            End If
        End With
    End Sub

End Class
End Namespace
