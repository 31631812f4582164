Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID


Namespace SPCore

  ''' <summary>
  ''' Deletes the stored training of one table cell, found in the result by tableName, ROWINDEX and
  ''' FIELDNAME. It writes CREDITORID into the main entity field, then has the context engine held
  ''' by gSPCore delete the training against the child document of the cell's sheet. Unlike the
  ''' header-field command, it does no Training resets. Success returns an empty parameter XML
  ''' string.
  ''' </summary>
  Friend Class IDRCMDRemoveTrainingTableField
    Inherits IDRCommand

    Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As System.Xml.XmlDocument _
                                     , ByVal sdDoc As DCore.SuperDoc _
                                     , ByVal Result As RID _
                                     , ByVal gSPCore As SPCore _
                                     , ByVal tableName As String _
                                     , ByVal mainEntityIdAcceptLeadingZeros As Boolean _
                                     , ByVal DactylogramMsgTrained As String _
                                     , ByVal DactylogramMsgSGTrained As String _
                                     , ByVal DactylogramMsgMainEntityIdInvalid As String _
                                     , ByVal DactylogramMsgNotUseful As String _
                                     , ByVal DactylogramMsgSG_NoBBox As String _
        ) As String
      Try
        Dim strReturnParam As String

        'Parameters auslesen
        Dim strCreditorId As String = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")
        Dim strFieldname As String = GetCommandParamString(xmlCommandParams, "FIELDNAME", False, "")
        ' This is the row number inside the table named by the caller's tableName argument.
        Dim idxRow As Integer = GetCommandParamInteger(xmlCommandParams, "ROWINDEX", False, 0)

        'Key1 für Sendung setzen
        Dim rfKey1 As Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
        rfKey1.Value.Text = strCreditorId

        Dim rfField As Field = GetResultTableField(Result, tableName, idxRow, strFieldname)
        Dim ssdDoc As SuperDoc = sdDoc.Children(rfField.SheetIndex)
        ' This uses gSPCore's engine rather than the shared DContext.Training that the
        ' header-field commands use.
        gSPCore.gContextEngine.DeleteFieldTraining(rfField, ssdDoc)

        Dim idrO As New IDRParamOut
        strReturnParam = idrO.GetUTF8XMLString
        Return strReturnParam
      Catch ex As IDRCommandException
        Throw ex
      Catch ex As Exception
        ' Failures other than command errors surface as General errors that carry only the
        ' original message.
        Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
      End Try
    End Function

  End Class

End Namespace
