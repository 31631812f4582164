Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID

Namespace SPCore

  ''' <summary>
  ''' Trains one cell of a result table from a bounding box sent with the command. The box takes its
  ''' name and text from FIELDNAME and FIELDVALUE and is copied onto the cell at ROWINDEX of the
  ''' table named by tableName. The context engine held by gSPCore then trains it against the child
  ''' document of the box's sheet, relative to RELATIVE_FIELDNAME when one is given. There are no
  ''' Training resets here. The reply always sets STATE True and returns the search expression, with
  ''' "[]" turned into empty text.
  ''' </summary>
  Friend Class IDRCMDSetTrainingTableField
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
        Dim bBox As DSField

        'Parameters auslesen
        Dim strCreditorId As String = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")

        ' A Nothing box makes the next line throw, which ends up as a General command error.
        bBox = GetCommandParamBBox(xmlCommandParams, "BOUNDINGBOX", False, Nothing)
        bBox.Name = GetCommandParamString(xmlCommandParams, "FIELDNAME", False, "")
        bBox.Value.Text = GetCommandParamString(xmlCommandParams, "FIELDVALUE", False, "")
        ' This is handed to TrainField as its third argument; the header variant passes empty text
        ' there.
        Dim RelFieldName As String = GetCommandParamString(xmlCommandParams, "RELATIVE_FIELDNAME", False, "")
        Dim UseCheckCondition As Boolean = GetCommandParamBoolean(xmlCommandParams, "USE_CHECK_CONDITION", True, True)
        Dim idxRow As Integer = GetCommandParamInteger(xmlCommandParams, "ROWINDEX", False, 0)

        'Key1 für Sendung setzen
        Dim rfKey1 As DRID.Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
        rfKey1.Value.Text = strCreditorId

        ' The cell is looked up by the name just set on the box, so FIELDNAME chooses both the
        ' column and what gets trained.
        Dim rfField As Field = GetResultTableField(Result, tableName, idxRow, bBox.Name)
        bBox.CopyTo(rfField)
        ' The sheet is taken from the box rather than from the table cell.
        Dim ssdDoc As SuperDoc = sdDoc.Children(bBox.Value.SheetIndex)

        Dim strSearchRegExp As String = gSPCore.gContextEngine.TrainField(rfField, _
                                                                          UseCheckCondition _
                                                                          , RelFieldName _
                                                                          , ssdDoc _
                                                                          )
        If strSearchRegExp = "[]" Then
          strSearchRegExp = ""
        End If

        Dim idrO As New IDRParamOut
        idrO.AddParamBoolean("STATE", True)
        idrO.AddParamString("SEARCHREGEXP", strSearchRegExp)
        strReturnParam = idrO.GetUTF8XMLString
        Return strReturnParam
      Catch ex As IDRCommandException
        Throw ex
      Catch ex As Exception
        ' Everything except command errors is rewrapped as a General error that keeps only the
        ' message.
        Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
      End Try
    End Function

  End Class

End Namespace
