' Runs training and dactylogram commands received as XML strings and answers each with an XML
' string. ProcessData loads the parameter XML and deserializes the batch. It takes the first
' document of the batch together with its recognition result, then creates the command subclass
' that matches the command name and calls its ProcessCommand. The subclasses read inputs through
' the GetCommandParam helpers, which look under XML/PARAMS, and write values into result fields
' looked up by GetResultField. They build their reply with IDRParamOut, which starts with
' ERRORCODE 0. An IDRCommandException becomes an XML reply carrying its ERRORCODE and ERRORSTRING;
' any other failure escapes as an ApplicationException.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DPROCS
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DKeyWord
Imports Zendelor.AddIn.DRID

Namespace SPCore
''' <summary>
''' Base class for all commands. ProcessData is the single entry point, and each subclass overrides
''' ProcessCommand.
''' </summary>
Public Class IDRCommand

    Protected xmlCommandParams As String
    Protected xmlCustomData As String
    Protected sdBatch As SuperDoc

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the reply XML. Errors of type IDRCommandException come back as an error reply rather
    ''' than an exception.
    ''' </summary>
    Public Function ProcessData(ByVal commandString As String, ByVal xmlCommandParamsString As String, ByVal xmlCustomDataString As String, _
                                ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                ByVal DactylogramMsgSG_NoBBox As String) As String

        Dim xmlDoc As XmlDocument
        Dim dgraph As Zendelor.AddIn.LibDGraph2.DGraph
        Dim docBatch As SuperDoc
        Dim doc As SuperDoc
        Dim rid As RID
        Dim returnString As String

        Try
            SPCore.log_debug("ProcessResult", "sCommand=" & commandString)
            ' Only the first 200 characters of each input are logged, plus the last 20 characters
            ' of the custom data.
            SPCore.log_debug("ProcessResult", " xmlCommandParams: len=" & Len(xmlCommandParamsString).ToString & ":" & Left(xmlCommandParamsString, 200))
            SPCore.log_debug("ProcessResult", "")
            SPCore.log_debug("ProcessResult", " xmlCustomData: len=" & Len(xmlCustomDataString).ToString & ":" & Left(xmlCustomDataString, 200))
            SPCore.log_debug("ProcessResult", "")

            SPCore.log_debug("ProcessResult", " xmlCustomData:'" & Right(xmlCustomDataString, 20) & "'")
            SPCore.log_debug("ProcessResult", "")

            xmlDoc = New XmlDocument
            ' With no resolver, loading the parameters does not fetch external DTDs or entities.
            xmlDoc.XmlResolver = Nothing

            ' Len of Nothing is 0, so a Nothing string is rejected the same way as an empty one.
            ' The parameters are checked before the custom data is touched.
            If Len(xmlCommandParamsString) > 0 Then
                SPCore.log_debug("ProcessResult", "try to load xmlCommandParams")

                xmlDoc.LoadXml(xmlCommandParamsString)
            Else
                Throw New IDRInvalidParamsException("Empty xmlCommandParams")
            End If

            If Len(xmlCustomDataString) > 0 Then
                SPCore.log_debug("ProcessResult", "Try to load xmlCustomData")

                dgraph = SPCore.gObjectFactory.CreateDGraph
                ' The batch arrives as a string and is converted to UTF-8 bytes before the graph
                ' parses it.
                dgraph.LoadFromXMLBuffer(SPCore.App.Utilities.StringToUTF8(xmlCustomDataString))
                docBatch = SPCore.App.DeserializeDocument(dgraph)

                ' A batch that cannot be deserialized is reported as invalid parameters (-1), not
                ' as a general failure.
                If docBatch Is Nothing Then
                    SPCore.log_debug("ProcessResult", "DeserializeDocument returned nothing instead of a batch SuperDoc")
                    Throw New IDRInvalidParamsException("Invalid xmlCustomData")
                End If
                SPCore.log_debug("ProcessResult", "DeserializeDocument: OK")


                ' Only the first child of the batch's first child is used as the document; any
                ' other documents in the batch are ignored. If either level has no children, the
                ' index fails and the failure surfaces as an ApplicationException through the
                ' generic handler.
                doc = docBatch.Children(0).Children(0)

                ' The result record that the commands read and write is the one attached to this
                ' document's class data.
                rid = doc.ClassData.ToDocument.Result
                SPCore.log_debug("ProcessResult", "doctype " & rid.Name)


            Else
                Throw New IDRInvalidParamsException("Empty xmlCustomData")
            End If


            ' Each command name creates a fresh command object and passes it the same parsed
            ' document, result and configuration values.
            Select Case commandString
                Case "GET_TRAINING_INFO"
                    Dim cmd As IDRCommand = New IDRCMDGetTrainingInfo
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "SET_TRAINING"
                    Dim cmd As IDRCommand = New IDRCMDSetTraining
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "REMOVE_TRAINING"
                    Dim cmd As IDRCommand = New IDRCMDRemoveTraining
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "IS_TRAINED"
                    Dim cmd As IDRCommand = New IDRCMDIsTrained
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "SET_TRAINING_TABLEFIELD"
                    Dim cmd As IDRCommand = New IDRCMDSetTrainingTableField
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "REMOVE_TRAINING_TABLEFIELD"
                    Dim cmd As IDRCommand = New IDRCMDRemoveTrainingTableField
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "IS_TRAINED_TABLEFIELD"
                    Dim cmd As IDRCommand = New IDRCMDIsTrainedTableField
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "SET_DACTYLOGRAM"
                    Dim cmd As IDRCommand = New IDRCMDSetDactylogram
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)

                Case "REMOVE_DACTYLOGRAMS"
                    Dim cmd As IDRCommand = New IDRCMDRemoveDactylograms
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                Case "GET_DACTYLOGRAM_COUNT"
                    Dim cmd As IDRCommand = New IDRCMDGetDactylogramCount
                    returnString = cmd.ProcessCommand(xmlDoc, doc, rid, gSPCore, tableName, mainEntityIdAcceptLeadingZeros, DactylogramMsgTrained, DactylogramMsgSGTrained, _
                                                      DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox)
                ' An unknown name produces an error reply with code -1 and the name in the
                ' message.
                Case Else
                    Throw New IDRInvalidParamsException("Unknown command " & commandString)

            End Select
        Catch exIDR As IDRCommandException
            ' This converts command errors into a normal return value, so the caller must inspect
            ' ERRORCODE instead of catching an exception.
            returnString = exIDR.GetUTF8XMLString
        Catch ex As System.Exception
            ' The original exception is always kept as the inner exception. The message gets the
            ' stack trace appended only when that exception has its own inner exception.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

        Return returnString
    End Function

    ''' <summary>
    ''' Default for a subclass that does not override this: an empty string, with no XML at all.
    ''' </summary>
    Protected Overridable Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, _
                                                      ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                                      ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                                      ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                                      ByVal DactylogramMsgSG_NoBBox As String) As String
        Return ""
    End Function


    ' Helper Functions 

    Protected Friend Function GetCommandParamString(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, Optional defaultValue As String = "") As String
        Dim node As XmlNode

        ' Only the first matching element under XML/PARAMS is read, and its value comes from the
        ' element's first child node.
        node = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
        ' If the first child is an element, its Value is Nothing, and VB treats Nothing <> "" as
        ' False. Such a parameter counts as empty, just like a missing one.
        If (Not node Is Nothing) AndAlso (Not node.FirstChild Is Nothing) AndAlso (node.FirstChild.Value <> "") Then
            Return node.FirstChild.Value
        End If

        ' With canBeEmpty True, a missing or empty parameter yields defaultValue; otherwise it
        ' raises error -1.
        If Not canBeEmpty Then
            Throw New IDRInvalidParamsException(elementName & " is missing or empty")
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' A present but non-numeric value, such as "12a", raises an error even when canBeEmpty is
    ''' True. The default Nothing means 0.
    ''' </summary>
    Protected Friend Function GetCommandParamInteger(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, _
                                                     Optional defaultValue As Integer = Nothing) As Integer
        Dim node As XmlNode
        Dim value As Integer

        node = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
        If (Not node Is Nothing) AndAlso (Not node.FirstChild Is Nothing) AndAlso (node.FirstChild.Value <> "") Then
            If Not Integer.TryParse(node.FirstChild.Value, value) Then
                Throw New IDRInvalidParamsException(elementName & " contains no integer value")
            End If
            Return value
        End If

        If Not canBeEmpty Then
            Throw New IDRInvalidParamsException(elementName & " is missing or empty")
        Else
            Return defaultValue
        End If
    End Function

    Protected Friend Function GetCommandParamBoolean(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, _
                                                     Optional defaultValue As Boolean = Nothing) As Boolean
        Dim node As XmlNode
        Dim stringValue As String
        Dim boolValue As Boolean

        node = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
        If (Not node Is Nothing) AndAlso (Not node.FirstChild Is Nothing) AndAlso (node.FirstChild.Value <> "") Then
            ' Matching is case-insensitive after ToLower, so "True" and "TRUE" are accepted. "1"
            ' or "yes" raise an error. The default Nothing means False.
            stringValue = node.FirstChild.Value.ToLower
            Select Case stringValue
                Case "false"
                    boolValue = False
                Case "true"
                    boolValue = True
                Case Else
                    Throw New IDRInvalidParamsException(elementName & " contains no boolean value")
            End Select
            Return boolValue
        End If

        If Not canBeEmpty Then
            Throw New IDRInvalidParamsException(elementName & " is missing or empty")
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Parses a box written as six comma-separated integers: left, top, right, bottom, sheet index,
    ''' sheet side. For example, "10,20,110,40,0,1" gives a box from (10,20) to (110,40) on sheet 0,
    ''' side 1. This is the same format that AddParamBBox writes.
    ''' </summary>
    Friend Function GetCommandParamBBox(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, _
                                Optional defaultValue As DSField = Nothing) As DSField
        Dim node As XmlNode
        Dim strBBoxList As String
        Dim strBBox() As String
        Dim bbox As DSField = Nothing


        node = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
        If (Not node Is Nothing) AndAlso (Not node.FirstChild Is Nothing) AndAlso (node.FirstChild.Value <> "") Then
            strBBoxList = node.FirstChild.Value
            strBBox = strBBoxList.Split(",")
            ' Exactly six parts are required. "10,20,110,40" or a trailing comma (seven parts)
            ' raises an error.
            If strBBox.Length <> 6 Then
                Throw New IDRInvalidParamsException(elementName & " is incorrectly formatted")
            End If

            ' The DSField is created only after the count check passes, so defaultValue, which may
            ' be Nothing, is what comes back when the parameter is absent.
            bbox = New DSField
            If Not Integer.TryParse(strBBox(0), bbox.Value.BoundingBox.Left) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            If Not Integer.TryParse(strBBox(1), bbox.Value.BoundingBox.Top) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            If Not Integer.TryParse(strBBox(2), bbox.Value.BoundingBox.Right) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            If Not Integer.TryParse(strBBox(3), bbox.Value.BoundingBox.Bottom) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            If Not Integer.TryParse(strBBox(4), bbox.Value.SheetIndex) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            If Not Integer.TryParse(strBBox(5), bbox.Value.SheetSide) Then
                Throw New IDRInvalidParamsException(elementName & " could not be parsed")
            End If
            Return bbox
        End If

        If Not canBeEmpty Then
            Throw New IDRInvalidParamsException(elementName & " is missing or empty")
        Else
            Return defaultValue
        End If

    End Function

    ''' <summary>
    ''' A missing field raises General (-2) rather than InvalidParams, because the result record,
    ''' not the caller's input, lacks it.
    ''' </summary>
    Protected Function GetResultField(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal FieldName As String) As Zendelor.AddIn.DRID.Field
        If Not Result.Regions.ItemExists(FieldName) Then
            Throw New IDRCommandException(IDRCommandException.Errors.General, "Field " & FieldName & " is missing in the result")
        End If
        Return Result.Regions(FieldName).ToField
    End Function

    ''' <summary>
    ''' Checks that the table exists, is not empty and that RowIndex is in range. With 3 rows,
    ''' indexes 0 to 2 pass and 3 is rejected. The field name inside the row is not checked.
    ''' </summary>
    Protected Function GetResultTableField(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal TableName As String, ByVal RowIndex As Integer, ByVal FieldName As String) As Zendelor.AddIn.DRID.Field
        If Not Result.Regions.ItemExists(TableName) Then
            Throw New IDRCommandException(IDRCommandException.Errors.General, "Table " & TableName & " is missing in the result")
        End If
        Dim Table As Zendelor.AddIn.DRID.Table = Result.Regions(TableName).ToTable
        If Table.Rows.Count = 0 Then
            Throw New IDRCommandException(IDRCommandException.Errors.General, "Table " & TableName & " is empty")
        End If
        If RowIndex < 0 Then
            Throw New IDRCommandException(IDRCommandException.Errors.General, "Invalid RowIndex: " & RowIndex.ToString)
        End If
        If RowIndex > Table.Rows.Count - 1 Then
            Throw New IDRCommandException(IDRCommandException.Errors.General, "RowIndex is greater than the table upper bound")
        End If
        Dim Row As Zendelor.AddIn.DRID.Row = Table.Rows(RowIndex)
        Return Row.Regions(FieldName).ToField
    End Function

End Class

''' <summary>
''' Carries an error code and message. Once ProcessData catches it, it becomes the reply itself.
''' </summary>
Friend Class IDRCommandException : Inherits System.Exception

    Public Sub New(ByVal errorCode As Errors, ByVal errorMessage As String)
        MyBase.New(errorMessage)
        Me.errorCode = errorCode
        Me.errorMessage = errorMessage
    End Sub

    ''' <summary>
    ''' Codes are negative so they cannot be confused with the 0 that IDRParamOut writes for
    ''' success.
    ''' </summary>
    Public Enum Errors As Integer
        InvalidParams = -1
        General = -2
    End Enum

    Private errorCode As Integer
    Private errorMessage As String

    Public Function GetUTF8XMLString() As String
        Dim str As String
        Dim xmlDoc As XmlDocument
        Dim memoryStream As New MemoryStream
        Dim bytesCharsUTF8() As Char

        ' SecurityElement.Escape turns <, >, &, quotes and apostrophes into entities, so any
        ' message text loads as element text.
        str = "<XML><PARAMS><ERRORCODE>" + Me.errorCode.ToString + "</ERRORCODE><ERRORSTRING>" + System.Security.SecurityElement.Escape(Me.errorMessage) + "</ERRORSTRING></PARAMS></XML>"

        xmlDoc = New XmlDocument
        xmlDoc.LoadXml(str)

        ' The document is saved to memory and the bytes are decoded as UTF-8, so the reply text is
        ' whatever XmlDocument writes.
        xmlDoc.Save(memoryStream)
        bytesCharsUTF8 = System.Text.Encoding.UTF8.GetChars(memoryStream.ToArray)
        Dim returnString As New String(bytesCharsUTF8)

        memoryStream.Dispose()

        Return returnString
    End Function

End Class

''' <summary>
''' Invalid-parameter errors always use code -1, and the message is prefixed with "Invalid
''' parameters".
''' </summary>
Friend Class IDRInvalidParamsException : Inherits IDRCommandException
    Sub New()
        MyBase.New(Errors.InvalidParams, "Invalid parameters")
    End Sub

    Sub New(ByVal detailedDescription As String)
        MyBase.New(Errors.InvalidParams, "Invalid parameters: " + detailedDescription)
    End Sub
End Class


''' <summary>
''' Stores a dactylogram for the current document. The command requires a dactylogram box with
''' optional text and accepts an optional safeguard box with optional text. It fills the matching
''' result fields, reading the text from the page when none is given, then hands the result to
''' AddDactylogram.
''' </summary>
Friend Class IDRCMDSetDactylogram : Inherits IDRCommand

    Public Sub New()

    End Sub

    Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, _
                                                ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                                ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                                ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                                ByVal DactylogramMsgSG_NoBBox As String) As String

        Dim dactylogramOutputField As Zendelor.AddIn.DRID.Field
        Dim safeguardOutputField As Zendelor.AddIn.DRID.Field
        Dim retValue As Boolean
        Dim errorMessage As String
        Dim safeguardText As String
        Dim safeguardBBox, dactylogramBBox As DSField
        Dim creditorId As String
        Try

            creditorId = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")

            ' canBeEmpty is False, so this either throws or returns a box, and the next line can
            ' safely set its text.
            dactylogramBBox = GetCommandParamBBox(xmlCommandParams, "DACTYLOGRAM_BOUNDINGBOX", False, Nothing)
            dactylogramBBox.Value.Text = GetCommandParamString(xmlCommandParams, "DACTYLOGRAM_TEXT", True, "")

            safeguardBBox = GetCommandParamBBox(xmlCommandParams, "SAFEGUARD_BOUNDINGBOX", True, Nothing)
            ' SAFEGUARD_TEXT is read only when SAFEGUARD_BOUNDINGBOX was supplied.
            If Not IsNothing(safeguardBBox) Then
                safeguardBBox.Value.Text = GetCommandParamString(xmlCommandParams, "SAFEGUARD_TEXT", True, "")
            End If

            ' Set MainEntityID field
            Dim creditorIdOutputField As Zendelor.AddIn.DRID.Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
            creditorIdOutputField.Value.Text = creditorId

            ' Set Dactylogram field
            dactylogramOutputField = GetResultField(Result, SPCore.FieldMapping.Dactylogram)

            ' The box and the optional text are copied into the result field. The emptiness test
            ' below runs on the copied value.
            dactylogramBBox.CopyTo(dactylogramOutputField)

            ' Dactylogram may be empty but a bounding box must be provided
            If dactylogramOutputField.Value.Text = "" Then
                Dim peek As Zendelor.AddIn.DRID.Field
                ' Reads one string from the given box on the given sheet. AssignEx then takes the
                ' whole peeked value, not only its text.
                peek = SPCore.gContextEngine.PeekArea(sdDoc, dactylogramOutputField.Value.SheetIndex, dactylogramOutputField.Value.BoundingBox, 1, Zendelor.AddIn.DCID.ERegionType.ftString, EPeekPlace.ppChildren)
                dactylogramOutputField.Value.AssignEx(peek.Value)
            End If

            safeguardText = ""
            If Not IsNothing(safeguardBBox) Then
                ' Copy safeguard field result
                safeguardOutputField = GetResultField(Result, SPCore.FieldMapping.DactylogramSafeguard)
                safeguardBBox.CopyTo(safeguardOutputField)

                ' For the safeguard, only the peeked text is copied into the field.
                If safeguardOutputField.Value.Text = "" Then
                    ' Determine the source text in the safeguard
                    Dim peek As Zendelor.AddIn.DRID.Field
                    peek = SPCore.gContextEngine.PeekArea(sdDoc, safeguardOutputField.Value.SheetIndex, safeguardOutputField.Value.BoundingBox, 1, Zendelor.AddIn.DCID.ERegionType.ftString, EPeekPlace.ppChildren)
                    safeguardOutputField.Value.Text = peek.Value.Text
                    safeguardText = peek.Value.Text
                End If
            End If

            Dim childSuperDoc As SuperDoc = sdDoc.Children(dactylogramBBox.Value.SheetIndex)
            retValue = False
            errorMessage = ""
            ' AddDactylogram receives the result with the creditor, dactylogram and optional
            ' safeguard fields already set above. Its Boolean return alone decides the reply.
            If gSPCore.AddDactylogram(sdDoc, Result, mainEntityIdAcceptLeadingZeros, DactylogramMsgMainEntityIdInvalid, DactylogramMsgNotUseful, DactylogramMsgSG_NoBBox, _
                                      DactylogramMsgTrained, DactylogramMsgSGTrained, errorMessage) Then

                retValue = True
            Else
                retValue = False
            End If

            Dim output As IDRParamOut
            output = New IDRParamOut
            ' On success, BOUNDINGBOX echoes the final box in the same six-integer format as the
            ' input. On failure, every value is empty and STATE is False.
            If retValue Then
                output.AddParamBBox("BOUNDINGBOX", dactylogramOutputField.Value)
                output.AddParamString("DACTYLOGRAM_TEXT", dactylogramOutputField.Value.Text)
                output.AddParamString("SAFEGUARD_TEXT", safeguardText)
                output.AddParamBoolean("STATE", True)
            Else
                output.AddParamString("BOUNDINGBOX", "")
                output.AddParamString("DACTYLOGRAM_TEXT", "")
                output.AddParamString("SAFEGUARD_TEXT", "")
                output.AddParamBoolean("STATE", False)
            End If
            Return output.GetUTF8XMLString
        Catch exResult As IDRCommandException
            Throw exResult
        Catch ex As System.Exception
            Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
        End Try
    End Function

End Class

''' <summary>
''' Deletes the dactylograms stored for the creditor given in CREDITORID.
''' </summary>
Friend Class IDRCMDRemoveDactylograms : Inherits IDRCommand

    Public Sub New()

    End Sub

    Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, _
                                                ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                                ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                                ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                                ByVal DactylogramMsgSG_NoBBox As String) As String

        Dim remove_all As Boolean

        Try
            Dim creditorId As String

            creditorId = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")

            ' Always True here; no parameter can limit the removal.
            remove_all = True


            ' Set MainEntityID field
            Dim creditorIdOutputField As Zendelor.AddIn.DRID.Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
            creditorIdOutputField.Value.Text = creditorId


            gSPCore.DeleteDactylograms(sdDoc, Result, remove_all, mainEntityIdAcceptLeadingZeros)

            Dim output As IDRParamOut
            output = New IDRParamOut
            ' The reply carries only the default ERRORCODE 0 and empty ERRORSTRING.
            Return output.GetUTF8XMLString
        Catch exResult As IDRCommandException
            Throw exResult
        Catch ex As System.Exception
            Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
        End Try
    End Function

End Class

''' <summary>
''' Counts the dactylograms stored for the creditor given in CREDITORID and returns the number as
''' DACTYLOGRAM_COUNT.
''' </summary>
Friend Class IDRCMDGetDactylogramCount : Inherits IDRCommand

    Public Sub New()

    End Sub

    Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, _
                                                ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                                ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                                ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                                ByVal DactylogramMsgSG_NoBBox As String) As String
        Try
            Dim creditorId As String
            Dim remove_all As Boolean
            Dim count As Integer

            creditorId = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")

            remove_all = True


            ' Set MainEntityID field
            Dim creditorIdOutputField As Zendelor.AddIn.DRID.Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
            creditorIdOutputField.Value.Text = creditorId


            ' The creditor field must be written first, because DactylogramCount receives the
            ' result containing it.
            count = gSPCore.DactylogramCount(sdDoc, Result, remove_all, mainEntityIdAcceptLeadingZeros)

            Dim output As IDRParamOut
            output = New IDRParamOut
            output.AddParamInteger("DACTYLOGRAM_COUNT", count)
            Return output.GetUTF8XMLString
        Catch exResult As IDRCommandException
            Throw exResult
        Catch ex As System.Exception
            Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
        End Try
    End Function

End Class

''' <summary>
''' Builds a reply document. It starts as XML/PARAMS with ERRORCODE 0 and an empty ERRORSTRING, and
''' each Add call appends one more element under PARAMS in call order.
''' </summary>
Friend Class IDRParamOut
    Private paramOutXML As XmlDocument
    Private pathRoot As System.Xml.XPath.XPathNavigator
    Private pathParams As System.Xml.XPath.XPathNavigator

    Public Sub New()
        Dim str As String

        str = "<XML><PARAMS><ERRORCODE>0</ERRORCODE><ERRORSTRING></ERRORSTRING></PARAMS></XML>"
        paramOutXML = New XmlDocument
        paramOutXML.LoadXml(str)
        pathRoot = paramOutXML.CreateNavigator
        ' The navigator is kept on PARAMS so that every Add method appends there.
        pathParams = pathRoot.SelectSingleNode("XML/PARAMS")
    End Sub


    Public Sub AddParamBoolean(ByVal paramName As String, ByVal paramValue As Boolean)
        Dim value As String

        value = ""
        If paramValue Then
            ' This writes "True" or "False", which GetCommandParamBoolean accepts after
            ' lowercasing.
            value = Boolean.TrueString
        Else
            value = Boolean.FalseString
        End If

        pathParams.AppendChildElement(String.Empty, paramName, String.Empty, value)
    End Sub

    Public Sub AddParamString(ByVal paramName As String, ByVal paramValue As String)
        pathParams.AppendChildElement(String.Empty, paramName, String.Empty, paramValue)
    End Sub

    Public Sub AddParamInteger(ByVal paramName As String, ByVal paramValue As Integer)
        pathParams.AppendChildElement(String.Empty, paramName, String.Empty, paramValue.ToString)
    End Sub

    Public Sub AddParamBBox(ByVal paramName As String, ByVal paramValue As Zendelor.AddIn.DRID.Value)
        Dim value As String

        With paramValue.BoundingBox
            ' SheetSide is written as its integer value, so the text can be parsed back by
            ' GetCommandParamBBox.
            value = String.Format("{0},{1},{2},{3},{4},{5}", .Left, .Top, .Right, .Bottom, paramValue.SheetIndex, CInt(paramValue.SheetSide))
            pathParams.AppendChildElement(String.Empty, paramName, String.Empty, value)
        End With
    End Sub

    'format of the XML output subtree
    '<paramName>
    '    <ITEM>
    '        <keyNodeName>Key</keyNodeName>
    '        <valueNodeName>value</valueNodeName>
    '    </ITEM>
    '</paramName>
    Public Sub AddParamStringDictionary(ByVal paramName As String, ByVal paramValue As Dictionary(Of String, String), ByVal KeyNodeName As String, ByVal ValueNodeName As String)
        Dim parentNode As XmlNode

        parentNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, paramName, String.Empty)

        For Each key As String In paramValue.Keys
            Dim itemNode As XmlNode
            itemNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, "ITEM", String.Empty)

            Dim keyNode As XmlNode
            keyNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, KeyNodeName, String.Empty)
            keyNode.InnerText = key
            itemNode.AppendChild(keyNode)

            Dim valueNode As XmlNode
            valueNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, ValueNodeName, String.Empty)
            valueNode.InnerText = paramValue(key)
            itemNode.AppendChild(valueNode)

            parentNode.AppendChild(itemNode)
        Next

        Dim paramsNode As XmlNode
        ' The document is loaded without an XML declaration, so its first child is XML, and XML's
        ' first child is PARAMS.
        paramsNode = paramOutXML.ChildNodes(0).ChildNodes(0)
        paramsNode.AppendChild(parentNode)
    End Sub

    Public Function GetUTF8XMLString() As String
        Dim memoryStream As New MemoryStream
        Dim bytesCharsUTF8 As Char()

        ' The document is saved to memory and the bytes are decoded as UTF-8 to produce the
        ' returned string.
        paramOutXML.Save(memoryStream)
        bytesCharsUTF8 = System.Text.Encoding.UTF8.GetChars(memoryStream.ToArray)
        GetUTF8XMLString = New String(bytesCharsUTF8)
        memoryStream.Dispose()

        Return GetUTF8XMLString
    End Function

End Class
End Namespace
