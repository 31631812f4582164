' Handles string-encoded commands: ProcessData logs and parses the XML parameter string,
' deserializes the custom-data string into a batch SuperDoc, takes its first document and that
' document's RID result, and picks a handler by command name. Training commands are forwarded to
' SPCore.IDRCommand. The three dactylogram commands run subclasses of IDRCommand that override
' ProcessCommand and use the protected GetCommandParam and GetResult helpers. Handlers report
' problems by throwing IDRCommandException or IDRInvalidParamsException, which ProcessData turns
' into an XML reply with a negative ERRORCODE. Success replies are built with IDRParamOut, whose
' document starts with ERRORCODE 0, and both kinds share the XML/PARAMS layout that the parameter
' readers expect on input.
Imports System.Xml
Imports System.Text
Imports System.IO
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.LibDGraph2

Namespace SPAP
    ''' <summary>
    ''' Serves both as the dispatcher, through ProcessData, and as the base of the command handlers;
    ''' a handler instance is created per request and receives everything it needs as ProcessCommand
    ''' arguments.
    ''' </summary>
    Friend Class IDRCommand
        Protected xmlCommandParams As String
        Protected xmlCustomData As String
        Protected sdBatch As SuperDoc

        ''' <summary>
        ''' Returns the handler's UTF-8 XML reply, or an error reply for any IDRCommandException
        ''' raised inside the Try, including the validation throws below; any other exception leaves
        ''' as an ApplicationException.
        ''' </summary>
        Public Function ProcessData(ByVal commandString As String, ByVal xmlCommandParamsString As String, ByVal xmlCustomDataString As String) As String
            Try
                log_debug("ProcessResult", "sCommand=" & commandString)

                ' Logs the length and at most the first 200 characters of each payload.
                log_debug("ProcessResult", " xmlCommandParams: len=" & Len(xmlCommandParamsString).ToString & ":" & Left(xmlCommandParamsString, 200))
                log_debug("ProcessResult", "")
                log_debug("ProcessResult", " xmlCustomData: len=" & Len(xmlCustomDataString).ToString & ":" & Left(xmlCustomDataString, 200))
                log_debug("ProcessResult", "")
                log_debug("ProcessResult", " xmlCustomData:'" & Right(xmlCustomDataString, 20) & "'") 'Letzte 20 Zeichen
                log_debug("ProcessResult", "")

                Dim xmlCommandParams As New XmlDocument
                ' An empty parameter string is rejected before parsing; malformed non-empty XML
                ' makes LoadXml throw an XmlException, which is not an IDRCommandException and so
                ' leaves through the generic catch as an ApplicationException.
                If Len(xmlCommandParamsString) > 0 Then
                    log_debug("ProcessResult", "try to load xmlCommandParams")
                    xmlCommandParams.LoadXml(xmlCommandParamsString)
                Else
                    Throw New IDRInvalidParamsException("Empty xmlCommandParams")
                End If

                Dim sdBatch As SuperDoc
                Dim sdDoc As SuperDoc
                Dim Result As RID
                If Len(xmlCustomDataString) > 0 Then
                    log_debug("ProcessResult", "Try to load xmlCustomData")

                    'deserialize the batch document
                    Dim DGraphXML As DGraph = DXBooster.ObjectFactory.CreateDGraph
                    ' The custom data is converted to UTF-8 bytes and loaded as a DGraph, which
                    ' CoreApplication then deserializes into the batch document.
                    DGraphXML.LoadFromXMLBuffer(CoreApplication.Utilities.StringToUTF8(xmlCustomDataString))

                    sdBatch = CoreApplication.DeserializeDocument(DGraphXML)
                    ' A failed deserialization is reported as invalid parameters (code -1) instead
                    ' of continuing with a null batch.
                    If sdBatch Is Nothing Then
                        log_debug("ProcessResult", "DeserializeDocument returned nothing instead of a batch SuperDoc")
                        Throw New IDRInvalidParamsException("Invalid xmlCustomData")
                    Else
                        log_debug("ProcessResult", "DeserializeDocument: OK")
                        ' The working document is the first child of the batch's first child; its
                        ' class data supplies the RID result that the handlers read and write.
                        sdDoc = sdBatch.Children(0).Children(0)
                        Result = sdDoc.ClassData.ToDocument.Result
                        log_debug("ProcessResult", "doctype " & Result.Name)
                    End If
                Else
                    Throw New IDRInvalidParamsException("Empty xmlCustomData")
                End If

                ' Declared as the base type so each Case below reaches the subclass's
                ' ProcessCommand through the Overridable call.
                Dim oCommand As IDRCommand

                ' Command names are matched exactly, with case; each of the seven training
                ' commands passes the same arguments to SPCore.IDRCommand, including the creditor
                ' table name and the leading-zero setting, and returns its reply unchanged.
                Select Case commandString
                    Case "GET_TRAINING_INFO"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "SET_TRAINING"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "REMOVE_TRAINING"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "IS_TRAINED"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "SET_TRAINING_TABLEFIELD"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "REMOVE_TRAINING_TABLEFIELD"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    Case "IS_TRAINED_TABLEFIELD"
                        Return New SPCore.IDRCommand().ProcessData(commandString, xmlCommandParamsString, xmlCustomDataString, gSPCore, gDatabaseMapping.CreditorData.Name, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, "", "", "", "", "")

                    ' The dactylogram handlers receive the parsed parameter document rather than
                    ' the raw string, plus the document and result picked above.
                    Case "SET_DACTYLOGRAM"
                        oCommand = New IDRCMDSetDactylogram
                        Return oCommand.ProcessCommand(xmlCommandParams, sdDoc, Result)

                    Case "REMOVE_DACTYLOGRAMS"
                        oCommand = New IDRCMDRemoveDactylograms
                        Return oCommand.ProcessCommand(xmlCommandParams, sdDoc, Result)

                    Case "GET_DACTYLOGRAM_COUNT"
                        oCommand = New IDRCMDGetDactylogramCount
                        Return oCommand.ProcessCommand(xmlCommandParams, sdDoc, Result)

                    ' An unknown name yields an InvalidParams reply; sending "FOO" returns
                    ' ERRORCODE -1 with ERRORSTRING "Invalid parameters: Unknown command FOO".
                    Case Else
                        Throw New IDRInvalidParamsException("Unknown command " & commandString)

                End Select
            Catch ex As IDRCommandException
                ' Error replies are returned, not thrown, so the caller gets an XML reply for
                ' every validation or handler failure.
                Return ex.GetUTF8XMLString()
            Catch ex As Exception
                Debug.WriteLine(ex.ToString())
                ' When the exception wraps another one, its stack trace is appended after a CR LF
                ' to the new message; in both branches the caught exception becomes the inner
                ' exception.
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + Chr(13) + Chr(10) + ex.StackTrace, ex)
                End If
            End Try

        End Function

        ''' <summary>
        ''' The base returns an empty string; every handler reached from ProcessData overrides it
        ''' and returns an IDRParamOut reply.
        ''' </summary>
        Protected Overridable Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As SuperDoc, ByVal Result As RID) As String
            Return ""
        End Function

        ''' <summary>
        ''' Reads the text of XML/PARAMS/elementName from the document root. Only the element's
        ''' first child counts, and only a non-empty text value is returned: a missing element, an
        ''' empty one such as &lt;CREDITORID/&gt;, or one whose first child is an element all fall
        ''' through, which throws unless canBeEmpty is True and then gives defaultValue. Example:
        ''' &lt;CREDITORID&gt;4711&lt;/CREDITORID&gt; yields "4711".
        ''' </summary>
        Protected Function GetCommandParamString(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, Optional ByVal defaultValue As String = "") As String
            Dim node As XmlNode = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
            If Not node Is Nothing AndAlso Not (node.FirstChild Is Nothing) AndAlso node.FirstChild.Value <> "" Then
                Return node.FirstChild.Value
            End If
            If Not canBeEmpty Then
                Throw New IDRInvalidParamsException(elementName & " is missing or empty")
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Same lookup rules as GetCommandParamString, but text that is present must pass
        ''' Integer.TryParse: "42" or " -7 " are accepted, while "4.2" or "abc" throw even when
        ''' canBeEmpty is True, because the default applies only to a missing or empty element.
        ''' </summary>
        Protected Function GetCommandParamInteger(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, Optional ByVal defaultValue As Integer = 0) As Integer
            Dim node As XmlNode = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
            If Not node Is Nothing AndAlso Not (node.FirstChild Is Nothing) AndAlso node.FirstChild.Value <> "" Then
                Dim nValue As Integer
                If Not Integer.TryParse(node.FirstChild.Value, nValue) Then
                    Throw New IDRInvalidParamsException(elementName & " contains no integer value")
                End If
                Return nValue
            End If
            If Not canBeEmpty Then
                Throw New IDRInvalidParamsException(elementName & " is missing or empty")
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Accepts only "true" or "false" in any letter case, so the "True"/"False" written by
        ''' IDRParamOut.AddParamBoolean reads back; values such as "1" or "yes" throw.
        ''' </summary>
        Protected Function GetCommandParamBoolean(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, Optional ByVal defaultValue As Boolean = False) As Boolean
            Dim node As XmlNode = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
            If Not node Is Nothing AndAlso Not (node.FirstChild Is Nothing) AndAlso node.FirstChild.Value <> "" Then
                Dim sValue As String = node.FirstChild.Value.ToLower
                Dim nValue As Boolean
                If sValue = "false" Then
                    nValue = False
                ElseIf sValue = "true" Then
                    nValue = True
                Else
                    Throw New IDRInvalidParamsException(elementName & " contains no boolean value")
                End If
                Return nValue
            End If
            If Not canBeEmpty Then
                Throw New IDRInvalidParamsException(elementName & " is missing or empty")
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Parses six comma-separated integers in the order Left, Top, Right, Bottom, SheetIndex,
        ''' SheetSide into a new DSField, the same order AddParamBBox writes. Example:
        ''' "10,20,110,40,0,0" gives a 100 by 20 box on sheet 0; five or seven parts, an empty part
        ''' or any non-integer part throws InvalidParams.
        ''' </summary>
        Protected Function GetCommandParamBBox(ByVal xmlCommandParams As XmlDocument, ByVal elementName As String, Optional ByVal canBeEmpty As Boolean = False, Optional ByVal defaultValue As DSField = Nothing) As DSField
            Dim node As XmlNode = xmlCommandParams.SelectSingleNode("XML/PARAMS/" & elementName)
            Dim bbox As DSField = Nothing
            If Not node Is Nothing AndAlso Not (node.FirstChild Is Nothing) AndAlso node.FirstChild.Value <> "" Then
                Dim parts As String() = node.FirstChild.Value.Split(New [Char]() {","c}, StringSplitOptions.None)
                If parts.Length <> 6 Then
                    Throw New IDRInvalidParamsException(elementName & " is incorrectly formatted")
                End If
                bbox = New DSField
                If Not Int32.TryParse(parts(0), bbox.Value.BoundingBox.Left) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                If Not Int32.TryParse(parts(1), bbox.Value.BoundingBox.Top) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                If Not Int32.TryParse(parts(2), bbox.Value.BoundingBox.Right) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                If Not Int32.TryParse(parts(3), bbox.Value.BoundingBox.Bottom) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                If Not Int32.TryParse(parts(4), bbox.Value.SheetIndex) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                If Not Int32.TryParse(parts(5), bbox.Value.SheetSide) Then
                    Throw New IDRInvalidParamsException(elementName & " could not be parsed")
                End If
                Return bbox
            End If
            If Not canBeEmpty Then
                Throw New IDRInvalidParamsException(elementName & " is missing or empty")
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' An absent field is reported with the General code (-2) rather than InvalidParams.
        ''' </summary>
        Protected Function GetResultField(ByVal Result As RID, ByVal FieldName As String) As Field
            If Not Result.Regions.ItemExists(FieldName) Then
                Throw New IDRCommandException(IDRCommandException.Errors.General, "Field " & FieldName & " is missing in the result")
            End If
            Return Result.Regions(FieldName).ToField()
        End Function

        ''' <summary>
        ''' Checks the table and the row index before indexing. For a table with 3 rows, RowIndex 0
        ''' to 2 is accepted, -1 gives "Invalid RowIndex: -1" and 3 gives the upper-bound message;
        ''' an empty table is rejected before the index is checked.
        ''' </summary>
        Protected Function GetResultTableField(ByVal Result As RID, ByVal TableName As String, ByVal RowIndex As Integer, ByVal FieldName As String) As Field
            If Not Result.Regions.ItemExists(TableName) Then
                Throw New IDRCommandException(IDRCommandException.Errors.General, "Table " & TableName & " is missing in the result")
            End If
            Dim table As Table = Result.Regions(TableName).ToTable()
            If table.Rows.Count = 0 Then
                Throw New IDRCommandException(IDRCommandException.Errors.General, "Table " & TableName & " is empty")
            End If
            If RowIndex < 0 Then
                Throw New IDRCommandException(IDRCommandException.Errors.General, "Invalid RowIndex: " & RowIndex.ToString())
            End If
            If RowIndex > table.Rows.Count - 1 Then
                Throw New IDRCommandException(IDRCommandException.Errors.General, "RowIndex is greater than the table upper bound")
            End If
            Return table.Rows(RowIndex).Regions(FieldName).ToField()
        End Function

    End Class

    ''' <summary>
    ''' Carries a numeric code and a message that GetUTF8XMLString renders as the error reply;
    ''' ProcessData catches this type and its subclass and returns that reply.
    ''' </summary>
    Friend Class IDRCommandException
        Inherits Exception

        Private errorCode As Integer
        Private errorMessage As String

        ''' <summary>
        ''' Negative codes mark failures; the success reply from IDRParamOut uses 0.
        ''' </summary>
        Enum Errors
            InvalidParams = -1
            General = -2
        End Enum

        Public Sub New(ByVal errorCode As Errors, ByVal errorMessage As String)
            MyBase.New(errorMessage)
            Me.errorCode = errorCode
            Me.errorMessage = errorMessage
        End Sub

        ''' <summary>
        ''' The message is set through InnerText after loading the skeleton, so characters such as
        ''' &lt; or &amp; are escaped instead of breaking LoadXml; the saved bytes are then decoded
        ''' back to a String as UTF-8.
        ''' </summary>
        Public Function GetUTF8XMLString() As String
            Dim xml As String = "<XML><PARAMS><ERRORCODE>" + Me.errorCode.ToString() + "</ERRORCODE><ERRORSTRING></ERRORSTRING></PARAMS></XML>"
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(xml)
            xmlDoc.SelectSingleNode("XML/PARAMS/ERRORSTRING").InnerText = Me.errorMessage
            Dim xmlStream As New MemoryStream()
            xmlDoc.Save(xmlStream)
            Dim utf8XML As New String(Encoding.UTF8.GetChars(xmlStream.ToArray()))
            xmlStream.Dispose()
            Return utf8XML
        End Function

    End Class

    ''' <summary>
    ''' Fixes the code to InvalidParams (-1) and prefixes the message; New
    ''' IDRInvalidParamsException("Empty xmlCustomData") gives "Invalid parameters: Empty
    ''' xmlCustomData".
    ''' </summary>
    Friend Class IDRInvalidParamsException
        Inherits IDRCommandException

        Public Sub New()
            MyBase.New(Errors.InvalidParams, "Invalid parameters")
        End Sub

        Public Sub New(ByVal detailedDescription As String)
            MyBase.New(Errors.InvalidParams, "Invalid parameters: " & detailedDescription)
        End Sub

    End Class

    ''' <summary>
    ''' Handles SET_DACTYLOGRAM: stores the creditor ID in the reference field, fills the
    ''' dactylogram field and the optional safeguard field from the request or from the page, calls
    ''' gSPCore.AddDactylogram, and reports the outcome.
    ''' </summary>
    Friend Class IDRCMDSetDactylogram
        Inherits IDRCommand

        Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As SuperDoc, ByVal Result As RID) As String
            Try
                'Variablen initialisieren
                Dim creditorID As String = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "") 'required param
                ' A required box with canBeEmpty False throws when absent, so
                ' boundingBoxDactylogram is never Nothing on the next line; the safeguard box may
                ' be Nothing.
                Dim boundingBoxDactylogram As DSField = GetCommandParamBBox(xmlCommandParams, "DACTYLOGRAM_BOUNDINGBOX", False, Nothing) 'required param
                boundingBoxDactylogram.Value.Text = GetCommandParamString(xmlCommandParams, "DACTYLOGRAM_TEXT", True, "") 'optional param
                Dim boundingBoxSafeguard As DSField = GetCommandParamBBox(xmlCommandParams, "SAFEGUARD_BOUNDINGBOX", True, Nothing) 'optional param
                If Not boundingBoxSafeguard Is Nothing Then
                    boundingBoxSafeguard.Value.Text = GetCommandParamString(xmlCommandParams, "SAFEGUARD_TEXT", True, "") 'optional param
                End If

                'Set ReferenceField
                Dim ReferenceField As Field = GetResultField(Result, gTraining.referenceField)
                ' The creditor ID is written into the result field named by
                ' gTraining.referenceField, so it travels with Result into the gSPCore call below.
                ReferenceField.Value.Text = creditorID

                'SetDactylogram
                Dim dactylogramField As Field = GetResultField(Result, gFieldMapping.Dactylogram)
                ' Box, sheet and any passed text are copied into the mapped dactylogram field of
                ' the result.
                boundingBoxDactylogram.CopyTo(dactylogramField)

                'If no dactylogram text was passed, read the content of the area from the document
                If dactylogramField.Value.Text = "" Then
                    ' With no text passed, the page under the box on the field's sheet is read
                    ' with PeekArea and the peeked value is assigned to the field.
                    Dim oArea As Field = gContextEngine.PeekArea(sdDoc, dactylogramField.Value.SheetIndex, dactylogramField.Value.BoundingBox, 1, Zendelor.AddIn.DCID.ERegionType.ciLine, 2)
                    dactylogramField.Value.AssignEx(oArea.Value)
                End If

                'Sicherheitsdaktylo
                Dim safeguardText As String = ""
                If Not boundingBoxSafeguard Is Nothing Then
                    Dim dactylogramSafeguardField As Field = GetResultField(Result, gFieldMapping.DactylogramSafeguard)
                    boundingBoxSafeguard.CopyTo(dactylogramSafeguardField)
                    If dactylogramSafeguardField.Value.Text = "" Then
                        Dim oArea As Field = gContextEngine.PeekArea(sdDoc, dactylogramSafeguardField.Value.SheetIndex, dactylogramSafeguardField.Value.BoundingBox, 1, Zendelor.AddIn.DCID.ERegionType.ciLine, 2)
                        ' Only the safeguard's text is taken from the peek, so its box stays as
                        ' passed; safeguardText is filled only on this path, so a SAFEGUARD_TEXT
                        ' sent in the request is not echoed in the reply.
                        dactylogramSafeguardField.Value.Text = oArea.Value.Text
                        safeguardText = oArea.Value.Text
                    End If
                End If

                'get the live superdoc
                Dim sdLive As SuperDoc = sdDoc.Children(boundingBoxDactylogram.Value.SheetIndex)

                Dim bRV As Boolean = False
                With gBooster
                    Dim eInvalidLiefIDSP As CLanguageTransformer = .GetErrorPattern(219, "Lieferanten ID ist ungültig.", "")
                    Dim eNotEnoughSP As CLanguageTransformer = .GetErrorPattern(203, "Eingabe reicht nicht aus: |1~S", "")
                    Dim eNoSAFBbox As CLanguageTransformer = .GetErrorPattern(204, "Absicherung hat keine Boundingbox", "")
                    Dim cBeleg_Learned_SP As CLanguageTransformer = .GetErrorPattern(205, "Daktylogramm wurde gelernt", "")
                    Dim cBeleg_SAFLearned_SP As CLanguageTransformer = .GetErrorPattern(206, "Gesichertes Daktylogramm wurde gelernt", "")
                    Dim PatRef As String = ""
                    ' The outcome of AddDactylogram decides the reply; False still produces a
                    ' normal reply with ERRORCODE 0 and STATE False, not an error reply.
                    If gSPCore.AddDactylogram(sdDoc, Result, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, eInvalidLiefIDSP.Text, eNotEnoughSP.Text, eNoSAFBbox.Text, cBeleg_Learned_SP.Text, cBeleg_SAFLearned_SP.Text, PatRef) = True Then
                        bRV = True
                    Else
                        bRV = False
                    End If
                End With

                Dim xmlParamOut As New IDRParamOut()
                If bRV = True Then
                    ' On success the reply echoes the dactylogram box in the six-number format of
                    ' GetCommandParamBBox, together with the field's final text.
                    xmlParamOut.AddParamBBox("BOUNDINGBOX", dactylogramField.Value)
                    xmlParamOut.AddParamString("DACTYLOGRAM_TEXT", dactylogramField.Value.Text)
                    xmlParamOut.AddParamString("SAFEGUARD_TEXT", safeguardText)
                    xmlParamOut.AddParamBoolean("STATE", True)
                Else
                    xmlParamOut.AddParamString("BOUNDINGBOX", "")
                    xmlParamOut.AddParamString("DACTYLOGRAM_TEXT", "")
                    xmlParamOut.AddParamString("SAFEGUARD_TEXT", "")
                    xmlParamOut.AddParamBoolean("STATE", False)
                End If
                Return xmlParamOut.GetUTF8XMLString()
            Catch ex As IDRCommandException
                ' Handler errors keep their code; any other exception becomes a General (-2) error
                ' carrying only its message, which ProcessData then returns as XML.
                Throw ex
            Catch ex As Exception
                Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Handles REMOVE_DACTYLOGRAMS: stores the creditor ID in the reference field, calls
    ''' gSPCore.DeleteDactylograms, and returns a bare success reply holding only ERRORCODE 0 and an
    ''' empty ERRORSTRING.
    ''' </summary>
    Friend Class IDRCMDRemoveDactylograms
        Inherits IDRCommand

        Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As SuperDoc, ByVal Result As RID) As String
            Try
                Dim creditorID As String = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "") 'required param

                'Set ReferenceField
                Dim ReferenceField As Field = GetResultField(Result, gTraining.referenceField)
                ReferenceField.Value.Text = creditorID

                'RemoveDactylograms
                gSPCore.DeleteDactylograms(sdDoc, Result, True, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros)

                Dim xmlParamOut As New IDRParamOut()
                Return xmlParamOut.GetUTF8XMLString()
            Catch ex As IDRCommandException
                Throw ex
            Catch ex As Exception
                Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Handles GET_DACTYLOGRAM_COUNT: sets the reference field like the other handlers and returns
    ''' the count from gSPCore.DactylogramCount as DACTYLOGRAM_COUNT.
    ''' </summary>
    Friend Class IDRCMDGetDactylogramCount
        Inherits IDRCommand

        Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As SuperDoc, ByVal Result As RID) As String
            Try
                Dim creditorID As String = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "") 'required param

                'Set ReferenceField
                Dim ReferenceField As Field = GetResultField(Result, gTraining.referenceField)
                ReferenceField.Value.Text = creditorID

                'Get Dactylogramcount
                Dim dactylogramCount As Integer = gSPCore.DactylogramCount(sdDoc, Result, True, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros)

                Dim xmlParamOut As New IDRParamOut()
                xmlParamOut.AddParamInteger("DACTYLOGRAM_COUNT", dactylogramCount)

                Return xmlParamOut.GetUTF8XMLString()
            Catch ex As IDRCommandException
                Throw ex
            Catch ex As Exception
                Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
            End Try

        End Function
    End Class

    ''' <summary>
    ''' Builds a success reply: the document starts as XML/PARAMS with ERRORCODE 0 and an empty
    ''' ERRORSTRING, and each Add call appends one element after those, in call order.
    ''' </summary>
    Friend Class IDRParamOut
        Private paramOutXML As XmlDocument
        Private pathRoot As System.Xml.XPath.XPathNavigator
        Private pathParams As System.Xml.XPath.XPathNavigator

        Public Sub New()
            Dim xml As String = "<XML><PARAMS><ERRORCODE>0</ERRORCODE><ERRORSTRING></ERRORSTRING></PARAMS></XML>"
            paramOutXML = New XmlDocument()
            paramOutXML.LoadXml(xml)
            pathRoot = paramOutXML.CreateNavigator()
            ' pathParams stays positioned on PARAMS, which every AddParam method except the
            ' dictionary one appends to.
            pathParams = pathRoot.SelectSingleNode("XML/PARAMS")
        End Sub

        Public Sub AddParamBoolean(ByVal paramName As String, ByVal paramValue As Boolean)
            Dim stringValue As String = ""
            If paramValue Then
                stringValue = Boolean.TrueString
            Else
                stringValue = Boolean.FalseString
            End If

            ' AppendChildElement stores the value as escaped element text, here "True" or "False".
            pathParams.AppendChildElement(String.Empty, paramName, String.Empty, stringValue)
        End Sub

        Public Sub AddParamString(ByVal paramName As String, ByVal paramValue As String)
            pathParams.AppendChildElement(String.Empty, paramName, String.Empty, paramValue)
        End Sub

        Public Sub AddParamInteger(ByVal paramName As String, ByVal paramValue As Integer)
            pathParams.AppendChildElement(String.Empty, paramName, String.Empty, paramValue.ToString())
        End Sub

        Public Sub AddParamBBox(ByVal paramName As String, ByVal paramValue As Zendelor.AddIn.DRID.Value)
            Dim rect As Rect = paramValue.BoundingBox
            ' Uses the order GetCommandParamBBox reads; box 10,20,110,40 on sheet 1, side 0 gives
            ' "10,20,110,40,1,0".
            Dim stringValue As String = String.Format("{0},{1},{2},{3},{4},{5}", rect.Left, rect.Top, rect.Right, rect.Bottom, paramValue.SheetIndex, CInt(paramValue.SheetSide))
            pathParams.AppendChildElement(String.Empty, paramName, String.Empty, stringValue)
        End Sub

        ''' <summary>
        ''' Builds &lt;paramName&gt;&lt;ITEM&gt;&lt;key/&gt;&lt;value/&gt;&lt;/ITEM&gt;… with one
        ''' ITEM per entry in the dictionary's enumeration order; an empty dictionary yields an
        ''' empty element.
        ''' </summary>
        Public Sub AddParamStringDictionary(ByVal paramName As String, ByVal paramValue As Dictionary(Of String, String), ByVal KeyNodeName As String, ByVal ValueNodeName As String)
            Dim node As XmlNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, paramName, String.Empty)
            For Each key As String In paramValue.Keys
                Dim itemNode As XmlNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, "ITEM", String.Empty)

                Dim keyNode As XmlNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, KeyNodeName, String.Empty)
                keyNode.InnerText = key
                itemNode.AppendChild(keyNode)

                Dim valueNode As XmlNode = paramOutXML.CreateNode(XmlNodeType.Element, String.Empty, ValueNodeName, String.Empty)
                valueNode.InnerText = paramValue.Item(key)
                itemNode.AppendChild(valueNode)

                node.AppendChild(itemNode)
            Next
            ' ChildNodes(0).ChildNodes(0) is the PARAMS element, because the loaded skeleton has
            ' no XML declaration, which makes XML the document's first child.
            Dim dummyNode As XmlNode = paramOutXML.ChildNodes(0).ChildNodes(0)
            dummyNode.AppendChild(node)
        End Sub

        ''' <summary>
        ''' Serializes through a MemoryStream and decodes the bytes as UTF-8, the same way as
        ''' IDRCommandException.GetUTF8XMLString.
        ''' </summary>
        Public Function GetUTF8XMLString() As String
            Dim xmlStream As New MemoryStream()
            paramOutXML.Save(xmlStream)
            Dim utf8XML As New String(Encoding.UTF8.GetChars(xmlStream.ToArray()))
            xmlStream.Dispose()
            Return utf8XML
        End Function

    End Class

End Namespace
