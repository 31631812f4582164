Imports System.Xml
Imports System.IO
Imports System.Text

Namespace SPAP
''' <summary>
''' Provides functionality for XML manipulation.
''' </summary>
Friend Class XMLHandler
	''' <summary>
	''' One document per handler. Every element operation acts on selectedElement, which serves as a
	''' cursor moved by the select methods.
	''' </summary>
	Private document As XmlDocument
	Private rootElementName As String
	Private selectedElement As XmlElement
	''' <summary>
	''' Only failures write this field; a successful call does not clear it. Read it with
	''' LastError(True) to take and reset it, so that a later check sees only newer errors.
	''' </summary>
	Private _lastError As Exception
	''' <summary>
	''' An empty string means the document did not come from disk, or has been closed.
	''' </summary>
	Private _currentFilePath As String = ""
	''' <summary>
	''' Keys are namespace prefixes, or "&lt;global&gt;" for the default namespace, mirroring the
	''' xmlns attributes of the root. The set methods keep it in step, but edits made through
	''' CurrentDocument do not.
	''' </summary>
	Private _documentNamespaces As New Dictionary(Of String, String)

#Region "Properties"
	''' <summary>
	''' Returns the name of the currently selected XML element.
	''' </summary>
	Public ReadOnly Property SelectedElementName() As String
		Get
			' These properties do not catch. With no element selected they throw instead of
			' recording the error in _lastError.
			Return selectedElement.Name
		End Get
	End Property

	''' <summary>
	''' Returns the local name (without namespace prefix) of the currently selected XML element.
	''' </summary>
	Public ReadOnly Property SelectedElementLocalName() As String
		Get
			Return selectedElement.LocalName
		End Get
	End Property

	''' <summary>
	''' Returns the namespace prefix of the currently selected XML element.
	''' </summary>
	Public ReadOnly Property SelectedElementNamespacePrefix() As String
		Get
			Return selectedElement.Prefix
		End Get
	End Property

	''' <summary>
	''' Returns the namespace (value of xmlns attribute) of the currently selected XML element.
	''' </summary>
	Public ReadOnly Property SelectedElementNamespace() As String
		Get
			Return selectedElement.NamespaceURI
		End Get
	End Property

	''' <summary>
	''' Returns the current XML document.
	''' </summary>
	Public ReadOnly Property CurrentDocument() As XmlDocument
		Get
			' Changes made through this object bypass DocumentNamespaces.
			Return document
		End Get
	End Property

	''' <summary>
	''' Returns the exception of the last occured error.
	''' </summary>
	Public ReadOnly Property LastError(Optional ByVal reset As Boolean = False) As Exception
		Get
			' The value is taken before clearing, so a reset read still returns the error it
			' clears.
			Dim erg As Exception = _lastError
			If reset = True Then
				_lastError = Nothing
			End If
			Return erg
		End Get
	End Property

	''' <summary>
	''' Returns the file path of the loaded XMl file.
	''' When previously a empty or disk-less XML document was created, an empty string will be returned.
	''' </summary>
	Public ReadOnly Property CurrentFilePath As String
		Get
			Return _currentFilePath
		End Get
	End Property

	''' <summary>
	''' Returns a dictionary with the document local namespace prefixes/names as key and the
	''' corresponding namespace URIs as value. A key of "&lt;global&gt;" means that the
	''' value represents the default namespace which defines the namespace
	''' of the document root element.
	''' </summary>
	Public ReadOnly Property DocumentNamespaces As Dictionary(Of String, String)
		Get
			' The instance is replaced on load, create, close and attribute reset, so a reference
			' held by a caller stops tracking the document after those calls.
			Return _documentNamespaces
		End Get
	End Property
#End Region

#Region "Read/write physical and virtual xml files"
	''' <summary>
	''' Opens a XML file from disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	Public Function loadXMLFile(ByVal filenameWithPath As String) As Boolean
		Try
			' The file is loaded into a separate document first. If Load throws, the handler keeps
			' the previous document, path and namespace dictionary.
			Dim loadedDocument As New XmlDocument()
			' With no resolver, external resources referenced by the file, such as a DTD or
			' external entities, are not fetched during Load.
			loadedDocument.XmlResolver = Nothing
			loadedDocument.Load(filenameWithPath)
			document = loadedDocument
			_currentFilePath = filenameWithPath
			' Must run before getElementAttributes, which reads the attributes of selectedElement.
			' The namespace dictionary is thus filled from the root element only.
			selectRootElement()

			'Füllen des Dictionary mit Namespaces
			_documentNamespaces = New Dictionary(Of String, String)

			' Only xmlns declarations on the root are collected. "xmlns:ds" becomes key "ds" (the
			' text after the first colon), and a bare "xmlns" becomes "<global>". Attribute names
			' are unique per element, so Add cannot meet a duplicate key here.
			For Each attribute In getElementAttributes()
				If attribute.Key.ToLower.StartsWith("xmlns") Then
					If attribute.Key.Contains(":") Then
						_documentNamespaces.Add(attribute.Key.Split(":"c)(1), attribute.Value)
					Else
						_documentNamespaces.Add("<global>", attribute.Value)
					End If
				End If
			Next

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Opens a XML stream.
	''' </summary>
	''' <param name="xmlStream">A string with the XML stream.</param>
	Public Function loadXMLStream(ByVal xmlStream As String) As Boolean
		Try
			Dim loadedDocument As New XmlDocument()
			loadedDocument.XmlResolver = Nothing
			loadedDocument.LoadXml(xmlStream)
			document = loadedDocument
			' Text input has no file of origin, so the path is cleared.
			_currentFilePath = ""
			selectRootElement()

			'Füllen des Dictionary mit Namespaces
			_documentNamespaces = New Dictionary(Of String, String)

			For Each attribute In getElementAttributes()
				If attribute.Key.ToLower.StartsWith("xmlns") Then
					If attribute.Key.Contains(":") Then
						_documentNamespaces.Add(attribute.Key.Split(":"c)(1), attribute.Value)
					Else
						_documentNamespaces.Add("<global>", attribute.Value)
					End If
				End If
			Next

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Opens an XML stream.
	''' </summary>
	''' <param name="byteContent"></param>
	Public Function loadXMLStream(ByVal byteContent As Byte()) As Boolean
		Try
			Dim loadedDocument As New XmlDocument()
			loadedDocument.XmlResolver = Nothing
			' Load reads the encoding from a byte-order mark or the XML declaration in the bytes.
			loadedDocument.Load(New MemoryStream(byteContent))
			document = loadedDocument
			_currentFilePath = ""
			selectRootElement()

			'Füllen des Dictionary mit Namespaces
			_documentNamespaces = New Dictionary(Of String, String)

			For Each attribute In getElementAttributes()
				If attribute.Key.ToLower.StartsWith("xmlns") Then
					If attribute.Key.Contains(":") Then
						_documentNamespaces.Add(attribute.Key.Split(":"c)(1), attribute.Value)
					Else
						_documentNamespaces.Add("<global>", attribute.Value)
					End If
				End If
			Next

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	Public Function saveXMLToFile(ByVal filenameWithPath As String) As Boolean
		' Defaults: UTF-8, no declaration, no DOCTYPE, and closeFile True. After this overload the
		' document is discarded and later calls work on Nothing until something is loaded or
		' created.
		Return saveXMLToFile(filenameWithPath, Encoding.UTF8, False, True, False, "", "", "", "", True)
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	Public Function saveXMLToFile(ByVal filenameWithPath As String, ByVal closeFile As Boolean) As Boolean
		Return saveXMLToFile(filenameWithPath, Encoding.UTF8, False, True, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	Public Function saveXMLToFile(ByVal filenameWithPath As String, ByVal closeFile As Boolean, ByVal encoding As Encoding) As Boolean
		Return saveXMLToFile(filenameWithPath, encoding, False, True, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	Public Function saveXMLToFile(ByVal filenameWithPath As String, ByVal closeFile As Boolean, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean) As Boolean
		Return saveXMLToFile(filenameWithPath, encoding, writeDeclaration, standalone, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	''' <param name="docTypeName">The name of the DTD.</param>
	''' <param name="docTypePubId">The public identifier for the DTD.</param>
	''' <param name="docTypeSysId">The system identifier for the DTD.</param>
	''' <param name="docTypeSubset">The text to place inside the document type declaration.</param>
	Public Function saveXMLToFile(ByVal filenameWithPath As String, ByVal closeFile As Boolean, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean,
								  ByVal docTypeName As String, ByVal docTypePubId As String, ByVal docTypeSysId As String, ByVal docTypeSubset As String) As Boolean
		' Passing any DOCTYPE arguments always writes a DOCTYPE, even with empty strings.
		Return saveXMLToFile(filenameWithPath, encoding, writeDeclaration, standalone, True, docTypeName, docTypePubId, docTypeSysId, docTypeSubset, closeFile)
	End Function

	''' <summary>
	''' Writes a XML file to disk.
	''' </summary>
	''' <param name="filenameWithPath">A string with the file name and path.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	''' <param name="writeDocType">Indicates whether DTD information should be written.</param>
	''' <param name="docTypeName">The name of the DTD.</param>
	''' <param name="docTypePubId">The public identifier for the DTD.</param>
	''' <param name="docTypeSysId">The system identifier for the DTD.</param>
	''' <param name="docTypeSubset">The text to place inside the document type declaration.</param>
	''' <param name="closeFile">Indicates whether after the save process the physical/virtual XML file should be closed or not.</param>
	Private Function saveXMLToFile(ByVal filenameWithPath As String, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean,
								  ByVal writeDocType As Boolean, ByVal docTypeName As String, ByVal docTypePubId As String, ByVal docTypeSysId As String, ByVal docTypeSubset As String,
								  ByVal closeFile As Boolean) As Boolean
		Try
			Dim xmlSettings As New XmlWriterSettings()
			' Encoding.UTF8 emits a byte-order mark at the start of the output.
			xmlSettings.Encoding = encoding
			xmlSettings.NewLineChars = vbCrLf
			' Line breaks in text content are rewritten as CRLF on output.
			xmlSettings.NewLineHandling = NewLineHandling.Replace
			xmlSettings.NewLineOnAttributes = False
			xmlSettings.Indent = True
			xmlSettings.IndentChars = vbTab

			If Not writeDeclaration Then
				' Without this, the writer would emit an XML declaration on its own.
				xmlSettings.OmitXmlDeclaration = True
			End If

			Using xmlWriter As XmlWriter = XmlWriter.Create(filenameWithPath, xmlSettings)
				If writeDeclaration Then
					' The declaration must come first, then the DOCTYPE, then the content.
					' XmlWriter rejects any other order.
					xmlWriter.WriteStartDocument(standalone)
				End If

				If writeDocType Then
					' Written before the document content so it precedes the root element, as XML
					' requires.
					xmlWriter.WriteDocType(docTypeName, docTypePubId, docTypeSysId, docTypeSubset)
				End If

				writeDocumentContent(xmlWriter, writeDeclaration)
				xmlWriter.Close()
			End Using

			' Closing drops the document. Element methods then fail, recording the error in
			' _lastError, until a new document is loaded or created.
			If closeFile Then
				document = Nothing
				_currentFilePath = ""
				_documentNamespaces = New Dictionary(Of String, String) 'Reset DocumentNamespaces
			Else
				' Kept open, the handler now reports the file just written as its path, so a save
				' under a new name changes CurrentFilePath.
				_currentFilePath = filenameWithPath
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	Public Function saveXMLToStream(ByRef stream As Stream) As Boolean
		Return saveXMLToStream(stream, Encoding.UTF8, False, True, False, "", "", "", "", True)
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	Public Function saveXMLToStream(ByRef stream As Stream, ByVal closeFile As Boolean) As Boolean
		Return saveXMLToStream(stream, Encoding.UTF8, False, True, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	Public Function saveXMLToStream(ByRef stream As Stream, ByVal closeFile As Boolean, ByVal encoding As Encoding) As Boolean
		Return saveXMLToStream(stream, encoding, False, True, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	Public Function saveXMLToStream(ByRef stream As Stream, ByVal closeFile As Boolean, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean) As Boolean
		Return saveXMLToStream(stream, encoding, writeDeclaration, standalone, False, "", "", "", "", closeFile)
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="closeFile">Indicates whether after the write process the physical/virtual XML file should be closed or not.</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	''' <param name="docTypeName">The name of the DTD.</param>
	''' <param name="docTypePubId">The public identifier for the DTD.</param>
	''' <param name="docTypeSysId">The system identifier for the DTD.</param>
	''' <param name="docTypeSubset">The text to place inside the document type declaration.</param>
	Public Function saveXMLToStream(ByRef stream As Stream, ByVal closeFile As Boolean, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean,
									ByVal docTypeName As String, ByVal docTypePubId As String, ByVal docTypeSysId As String, ByVal docTypeSubset As String) As Boolean
		Return saveXMLToStream(stream, encoding, writeDeclaration, standalone, True, docTypeName, docTypePubId, docTypeSysId, docTypeSubset, closeFile)
	End Function

	''' <summary>
	''' Writes a XML stream.
	''' </summary>
	''' <param name="stream">The stream object to write to.</param>
	''' <param name="encoding">The encoding type of the XML stream (Default: UTF-8)</param>
	''' <param name="writeDeclaration">Indicates whether the XML declaration should be written.</param>
	''' <param name="standalone">Indicates wheter the XMl document is a standalone document.</param>
	''' <param name="writeDocType">Indicates whether DTD information should be written.</param>
	''' <param name="docTypeName">The name of the DTD.</param>
	''' <param name="docTypePubId">The public identifier for the DTD.</param>
	''' <param name="docTypeSysId">The system identifier for the DTD.</param>
	''' <param name="docTypeSubset">The text to place inside the document type declaration.</param>
	''' <param name="closeFile">Indicates whether after the save process the physical/virtual XML file should be closed or not.</param>
	Private Function saveXMLToStream(ByRef stream As Stream, ByVal encoding As Encoding, ByVal writeDeclaration As Boolean, ByVal standalone As Boolean,
									ByVal writeDocType As Boolean, ByVal docTypeName As String, ByVal docTypePubId As String, ByVal docTypeSysId As String, ByVal docTypeSubset As String,
								  ByVal closeFile As Boolean) As Boolean
		Try
			Dim xmlSettings As New XmlWriterSettings()
			xmlSettings.Encoding = encoding
			xmlSettings.NewLineChars = vbCrLf
			xmlSettings.NewLineHandling = NewLineHandling.Replace
			xmlSettings.NewLineOnAttributes = False
			xmlSettings.Indent = True
			xmlSettings.IndentChars = vbTab

			If Not writeDeclaration Then
				xmlSettings.OmitXmlDeclaration = True
			End If

			' XmlWriterSettings.CloseOutput is False by default, so the caller's stream stays open
			' after the writer is disposed.
			Using xmlWriter As XmlWriter = XmlWriter.Create(stream, xmlSettings)
				If writeDeclaration Then
					xmlWriter.WriteStartDocument(standalone)
				End If

				If writeDocType Then
					xmlWriter.WriteDocType(docTypeName, docTypePubId, docTypeSysId, docTypeSubset)
				End If

				writeDocumentContent(xmlWriter, writeDeclaration)
				xmlWriter.Close()
			End Using

			' Unlike the file variant, _currentFilePath is not touched here.
			If closeFile Then
				document = Nothing
				_documentNamespaces = New Dictionary(Of String, String) 'Reset DocumentNamespaces
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes the document's content to xmlWriter. When the declaration has already been written,
	''' the document's own one is skipped.
	''' </summary>
	Private Sub writeDocumentContent(ByVal xmlWriter As XmlWriter, ByVal writeDeclaration As Boolean)
		If writeDeclaration Then
			For Each childNode As XmlNode In document.ChildNodes
				If childNode.NodeType <> XmlNodeType.XmlDeclaration Then childNode.WriteTo(xmlWriter)
			Next
		Else
			document.Save(xmlWriter)
		End If
	End Sub

	''' <summary>
	''' Returns a string with the XML content.
	''' </summary>
	Public Function getXmlStream() As String
		Try
			Return document.OuterXml
		Catch ex As Exception
			_lastError = ex
			Return ""
		End Try
	End Function

	''' <summary>
	''' Closes the physical/virtual XML file.
	''' </summary>
	Public Sub closeXMLFile()
		Try
			document = Nothing
			_currentFilePath = ""
			_documentNamespaces = New Dictionary(Of String, String) 'Reset DocumentNamespaces
		Catch ex As Exception
			_lastError = ex
		End Try
	End Sub

	''' <summary>
	''' Creates a new XML file.
	''' </summary>
	''' <param name="rootElementName">The name of the new XML root element.</param>
	''' <param name="namespaceURI">The namespace (value for xmlns attribute of the root element) of the new XML root element.</param>
	Public Function createNewXML(ByVal rootElementName As String, Optional ByVal namespaceURI As String = "", Optional ByVal comments As List(Of String) = Nothing) As Boolean
		Try
			document = New XmlDocument()

			' Comments are appended before the root, so they sit at document level ahead of the
			' root element.
			If comments IsNot Nothing Then
				For Each Comment In comments
					document.AppendChild(document.CreateComment(Comment))
				Next
			End If

			' A freshly created element has no xmlns attribute node, even when namespaceURI is
			' given. The loop below then finds nothing, and the URI is declared only when the
			' writer saves the document.
			document.AppendChild(document.CreateElement(rootElementName, namespaceURI))
			selectRootElement()

			'Füllen des Dictionary mit Namespaces
			_documentNamespaces = New Dictionary(Of String, String)

			For Each attribute In getElementAttributes()
				If attribute.Key.ToLower.StartsWith("xmlns") Then
					If attribute.Key.Contains(":") Then
						_documentNamespaces.Add(attribute.Key.Split(":"c)(1), attribute.Value)
					Else
						_documentNamespaces.Add("<global>", attribute.Value)
					End If
				End If
			Next

			_currentFilePath = ""

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function
#End Region

#Region "Read/write xml elements"
	''' <summary>
	''' Selects the root element of the currently loaded or active XML document.
	''' </summary>
	Public Sub selectRootElement()
		Try
			' For a document without a root element this selects Nothing, and element methods then
			' fail into _lastError.
			selectedElement = document.DocumentElement
		Catch ex As Exception
			_lastError = ex
		End Try
	End Sub

	''' <summary>
	''' Returns a list with the child elements of the current element.
	''' </summary>
	''' <param name="withoutNamespace">Indictes whether the returned element names should be retrieved without namespace prefix (default: False).</param>
	Public Function getChildElementNames(Optional ByVal withoutNamespace As Boolean = False) As List(Of String)
		Try
			Dim erg As New List(Of String)

			For Each Element As XmlNode In selectedElement.ChildNodes
				If Element.NodeType = XmlNodeType.Element Then
					erg.Add(IIf(withoutNamespace, Element.LocalName, Element.Name).ToString)
				End If
			Next

			Return erg
		Catch ex As Exception
			_lastError = ex
			' Nothing signals failure, for example when there is no selection.
			' getChildElementCount then reports 0.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the number of the child elements of the current element.
	''' </summary>
	Public Function getChildElementCount() As Integer
		Try
			' Counts element children only; text, CDATA and comment nodes are excluded.
			Return getChildElementNames.Count
		Catch ex As Exception
			_lastError = ex
			Return 0
		End Try
	End Function

	''' <summary>
	''' Selects the first child element with the name elementName of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element.</param>
	Public Function selectChildElement(ByVal elementName As String) As Boolean
		Return internalSelectChildElement(elementName, Nothing)
	End Function

	''' <summary>
	''' Selects the first child element with the name elementName and the attributename as key and attributevalue as value of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element.</param>
	''' <param name="attributeKey">The name of the child element attribute to search for.</param>
	''' <param name="attributeValue">The value of the child element attribute to search for.</param>
	Public Function selectChildElement(ByVal elementName As String, ByVal attributeKey As String, ByVal attributeValue As String) As Boolean
		' A single key and value are wrapped as a one-entry filter.
		Return internalSelectChildElement(elementName, New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)(attributeKey, attributeValue)})
	End Function

	''' <summary>
	''' Selects the first child element with the name elementName and the attributename names as key and attributevalues as value of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element.</param>
	''' <param name="attributes">A dictionary of the child element attributes (attributename = key | Attributevalue = value) to search for.</param>
	Public Function selectChildElement(ByVal elementName As String, ByVal attributes As Dictionary(Of String, String)) As Boolean
		' Nothing means the search is by name only.
		If attributes Is Nothing Then
			Return internalSelectChildElement(elementName, Nothing)

		Else
			' Enumeration order does not matter, since every attribute must match.
			Dim attrList As New List(Of KeyValuePair(Of String, String))

			For Each Attribute In attributes
				attrList.Add(Attribute)
			Next

			Return internalSelectChildElement(elementName, attrList.ToArray)
		End If
	End Function

	''' <summary>
	'''  Selects the first child element with the name elementName and the attributename names as key and attributevalues as value of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element.</param>
	''' <param name="attributes">A dictionary of the child element attributes (attributename = key | Attributevalue = value) to search for.</param>
	Public Function selectChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Return internalSelectChildElement(elementName, attributes)
	End Function

	Private Function internalSelectChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Try
			' Only the children of the current element are searched; the current element itself
			' is never matched, even when it carries elementName.
			If selectedElement.HasChildNodes Then
				For Each ChildNode As XmlNode In selectedElement.ChildNodes
					If ChildNode.NodeType = XmlNodeType.Element Then
						' Matches by local or qualified name; the namespace URI is not compared.
						' "Signature" and "ds:Signature" both match a child named ds:Signature.
						If ChildNode.LocalName = elementName Or ChildNode.Name = elementName Then
							' Every given attribute must be present with exactly this value. A
							' child failing any of them is skipped, and the search goes on to the
							' next child with the same name.
							If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
								Dim hasFoundAttrib As Boolean = True

								For Each attr In attributes
									If CType(ChildNode, XmlElement).HasAttribute(attr.Key) Then
										If CType(ChildNode, XmlElement).Attributes(attr.Key).Value <> attr.Value Then
											hasFoundAttrib = False
										End If
									Else
										hasFoundAttrib = False
									End If
								Next

								If hasFoundAttrib = False Then
									Continue For
								End If
							End If

							selectedElement = CType(ChildNode, XmlElement)

							Return True
						End If
					End If
				Next
			End If

			' No match leaves the selection unchanged.
			Return False
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Selects the first child element of the current element.
	''' </summary>
	Public Function selectFirstChildElement() As Boolean
		Try
			' With no element children, the (0) index throws, and the method returns False with
			' the error recorded. With children, the loop walks back over any earlier element
			' siblings.
			If internalSelectChildElement(getChildElementNames()(0), Nothing) Then

				Do
				Loop While selectPreviousSibling() = True

				Return True
			End If

			Return False
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Selects the last child element of the current element.
	''' </summary>
	Public Function selectLastChildElement() As Boolean
		Try
			' The lookup is by name and finds the first child with that name, so the loop below
			' walks forward to the real last element. For children a, b, a the name "a" first
			' selects the first a, then moves to b and on to the last a.
			If internalSelectChildElement(getChildElementNames()(getChildElementNames.Count - 1), Nothing) Then

				Do
				Loop While selectNextSibling() = True

				Return True
			End If

			Return False
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Selects the previous sibling element of the current element.
	''' </summary>
	Public Function selectPreviousSibling() As Boolean
		Try
			' Text and comment nodes between elements are skipped. If only such nodes lie before
			' the current element, the selection stays put and False is returned.
			If selectedElement Is selectedElement.ParentNode.FirstChild Then
				Return False
			Else
				Dim tmpNode As XmlNode = selectedElement.PreviousSibling

				Do While tmpNode.NodeType <> XmlNodeType.Element
					If tmpNode Is selectedElement.ParentNode.FirstChild Then
						Exit Do
					End If

					tmpNode = tmpNode.PreviousSibling
				Loop

				If tmpNode.NodeType = XmlNodeType.Element Then
					selectedElement = CType(tmpNode, XmlElement)
					Return True
				End If

				Return False
			End If
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Selects the next sibling element of the current element.
	''' </summary>
	Public Function selectNextSibling() As Boolean
		Try
			' Mirror of selectPreviousSibling: non-element nodes are skipped, and reaching the
			' parent's last child without an element returns False.
			If selectedElement Is selectedElement.ParentNode.LastChild Then
				Return False
			Else
				Dim tmpNode As XmlNode = selectedElement.NextSibling

				Do While tmpNode.NodeType <> XmlNodeType.Element
					If tmpNode Is selectedElement.ParentNode.LastChild Then
						Exit Do
					End If

					tmpNode = tmpNode.NextSibling
				Loop

				If tmpNode.NodeType = XmlNodeType.Element Then
					selectedElement = CType(tmpNode, XmlElement)
					Return True
				End If

				Return False
			End If
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Selects the parent element of the current element.
	''' </summary>
	Public Function selectParentElement() As Boolean
		Try
			' The root's parent is the XmlDocument node, which is not an XmlElement. The check
			' stops the cursor at the root instead of failing the cast.
			If selectedElement.ParentNode IsNot Nothing AndAlso Not selectedElement Is document.DocumentElement Then
				selectedElement = CType(selectedElement.ParentNode, XmlElement)
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElement(ByVal elementName As String, Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		' An empty namespace makes the child inherit the parent's namespace.
		Return internalAddChildElement(elementName, "", Nothing, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="attributeKey">The name of the new XML element attribute.</param>
	''' <param name="attributeValue">The value of the new XML element attribute.</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElement(ByVal elementName As String, ByVal attributeKey As String, ByVal attributeValue As String, Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		Return internalAddChildElement(elementName, "", New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)(attributeKey, attributeValue)}, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="attributes">A dictionary of the new XML element attributes (attributename = key | Attributevalue = value).</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String), Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		Return internalAddChildElement(elementName, "", attributes, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="attributes">A dictionary of the new XML element attributes (attributename = key | Attributevalue = value).</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElement(ByVal elementName As String, ByVal attributes As Dictionary(Of String, String), Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		' Attributes are created in the dictionary's enumeration order.
		If attributes Is Nothing Then
			Return internalAddChildElement(elementName, "", Nothing, value, selectChild)

		Else
			Dim attrList As New List(Of KeyValuePair(Of String, String))

			For Each Attribute In attributes
				attrList.Add(Attribute)
			Next

			Return internalAddChildElement(elementName, "", attrList.ToArray, value, selectChild)
		End If
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="namespaceURI">The namespace of the new XML element (Value for xmlns attribute).</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElementWithNamespace(ByVal elementName As String, ByVal namespaceURI As String, Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		' A URI differing from the parent's makes the writer declare xmlns on this element when
		' saving.
		Return internalAddChildElement(elementName, namespaceURI, Nothing, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="namespaceURI">The namespace of the new XML element (Value for xmlns attribute).</param>
	''' <param name="attributeKey">The name of the new XML element attribute.</param>
	''' <param name="attributeValue">The value of the new XML element attribute.</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElementWithNamespace(ByVal elementName As String, ByVal namespaceURI As String, ByVal attributeKey As String, ByVal attributeValue As String, Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		Return internalAddChildElement(elementName, namespaceURI, New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)(attributeKey, attributeValue)}, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="namespaceURI">The namespace of the new XML element (Value for xmlns attribute).</param>
	''' <param name="attributes">A dictionary of the new XML element attributes (attributename = key | Attributevalue = value).</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElementWithNamespace(ByVal elementName As String, ByVal namespaceURI As String, ByVal attributes() As KeyValuePair(Of String, String), Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		Return internalAddChildElement(elementName, namespaceURI, attributes, value, selectChild)
	End Function

	''' <summary>
	''' Adds a child element to the current element.
	''' </summary>
	''' <param name="elementName">The name of the new XML element.</param>
	''' <param name="namespaceURI">The namespace of the new XML element (Value for xmlns attribute).</param>
	''' <param name="attributes">A dictionary of the new XML element attributes (attributename = key | Attributevalue = value).</param>
	''' <param name="value">The value of the new XML element.</param>
	''' <param name="selectChild">Indicates whether the newly created element should be selected.</param>
	Public Function addChildElementWithNamespace(ByVal elementName As String, ByVal namespaceURI As String, ByVal attributes As Dictionary(Of String, String), Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		If attributes Is Nothing Then
			Return internalAddChildElement(elementName, namespaceURI, Nothing, value, selectChild)

		Else
			Dim attrList As New List(Of KeyValuePair(Of String, String))

			For Each Attribute In attributes
				attrList.Add(Attribute)
			Next

			Return internalAddChildElement(elementName, namespaceURI, attrList.ToArray, value, selectChild)
		End If
	End Function

	Private Function internalAddChildElement(ByVal elementName As String, Optional ByVal namespaceURI As String = "", Optional ByVal attributes() As KeyValuePair(Of String, String) = Nothing, Optional ByVal value As String = "", Optional ByVal selectChild As Boolean = False) As Boolean
		Try
			' With no URI given, the child takes the parent's NamespaceURI. Under a parent in a
			' default namespace "urn:a", the child is also in "urn:a" and is written without its
			' own xmlns. A prefixed elementName such as "p:x" is split by CreateElement into
			' prefix and local name.
			Dim ChildElement As XmlElement = selectedElement.AppendChild(document.CreateElement(elementName, IIf(namespaceURI.Length = 0, selectedElement.NamespaceURI, namespaceURI).ToString))

			' An empty value adds no text node, so the element is written as an empty element.
			If value <> "" Then
				ChildElement.InnerText = value
			End If

			If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
				For Each attr In attributes
					Dim attribute As XmlAttribute

					' A key of the form "qualifiedName|namespaceURI" creates a namespaced
					' attribute. For example, "p:id|urn:example" gives the attribute p:id in
					' urn:example. Text after a second "|" is ignored.
					If attr.Key.Contains("|") Then
						Dim attrParts() As String = attr.Key.Split("|"c)

						attribute = ChildElement.Attributes.Append(document.CreateAttribute(attrParts(0), attrParts(1)))
					Else
						attribute = ChildElement.Attributes.Append(document.CreateAttribute(attr.Key))
					End If

					attribute.Value = attr.Value
				Next
			End If

			' By default the selection stays on the parent, so repeated calls add siblings.
			If selectChild Then
				selectedElement = ChildElement
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Adds a cdata element to the current element.
	''' </summary>
	''' <param name="cDataValue">The value of the cdata.</param>
	Public Function addCDataChildElement(ByVal cDataValue As String) As Boolean
		Try
			Dim ChildElement As XmlCDataSection = document.CreateCDataSection(cDataValue)

			' Appended after any existing children of the current element.
			selectedElement.AppendChild(ChildElement)

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Adds a comment to the current element.
	''' </summary>
	''' <param name="comment">A string with the comment.</param>
	Public Function addComment(ByVal comment As String) As Boolean
		Try
			' The comment becomes the last child of the current element, not a node above it. Text
			' containing "--" or ending in "-" is accepted here, but XmlWriter rejects it on save.
			selectedElement.AppendChild(document.CreateComment(comment))

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Removes the first child element with the name elementName of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element to remove.</param>
	Public Function removeChildElement(ByVal elementName As String) As Boolean
		Return internalRemoveChildElement(elementName, Nothing)
	End Function

	''' <summary>
	''' Removes the first child element with the name elementName and the attributename as key and attributevalue as value.
	''' </summary>
	''' <param name="elementName">The name of the child element to remove.</param>
	''' <param name="attributeKey">The name of the child element attribute to search for.</param>
	''' <param name="attributeValue">The value of the child element attribute to search for.</param>
	Public Function removeChildElement(ByVal elementName As String, ByVal attributeKey As String, ByVal attributeValue As String) As Boolean
		Return internalRemoveChildElement(elementName, New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)(attributeKey, attributeValue)})
	End Function

	''' <summary>
	''' Removes the first child element with the name elementName and the attributename names as key and attributevalues as value.
	''' </summary>
	''' <param name="elementName">The name of the child element to remove.</param>
	''' <param name="attributes">A dictionary of the child element attributes (attributename = key | Attributevalue = value) to search for.</param>
	Public Function removeChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Return internalRemoveChildElement(elementName, attributes)
	End Function

	Private Function internalRemoveChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Try
			' Returns True whether or not a matching child was found. True only means nothing
			' threw. After a removal the selection rests on the parent of the removed node.
			If internalSelectChildElement(elementName, attributes) Then
				Dim nodeToRemove As XmlNode = selectedElement

				selectParentElement()
				selectedElement.RemoveChild(nodeToRemove)
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Comments the first child element with the name elementName of the current element.
	''' </summary>
	''' <param name="elementName">The name of the child element to comment.</param>
	Public Function commentChildElement(ByVal elementName As String) As Boolean
		Return internalCommentChildElement(elementName, Nothing)
	End Function

	''' <summary>
	''' Comments the first child element with the name elementName and the attributename as key and attributevalue as value.
	''' </summary>
	''' <param name="elementName">The name of the child element to comment.</param>
	''' <param name="attributeKey">The name of the child element attribute to search for.</param>
	''' <param name="attributeValue">The value of the child element attribute to search for.</param>
	Public Function commentChildElement(ByVal elementName As String, ByVal attributeKey As String, ByVal attributeValue As String) As Boolean
		Return internalCommentChildElement(elementName, New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)(attributeKey, attributeValue)})
	End Function

	''' <summary>
	''' Comments the first child element with the name elementName and the attributename names as key and attributevalues as value.
	''' </summary>
	''' <param name="elementName">The name of the child element to comment.</param>
	''' <param name="attributes">A dictionary of the child element attributes (attributename = key | Attributevalue = value) to search for.</param>
	Public Function commentChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Return internalCommentChildElement(elementName, attributes)
	End Function

	Private Function internalCommentChildElement(ByVal elementName As String, ByVal attributes() As KeyValuePair(Of String, String)) As Boolean
		Try
			If internalSelectChildElement(elementName, attributes) Then
				Dim nodeToComment As XmlNode = selectedElement
				' The comment text is the element's full markup, so the element can be restored by
				' parsing it back. If that markup itself contains "--", for example from a nested
				' comment, the writer refuses it on save.
				Dim commentNode As XmlComment = document.CreateComment(selectedElement.OuterXml)

				selectParentElement()
				' ReplaceChild keeps the commented element's position among its siblings. The
				' selection ends on the parent.
				selectedElement.ReplaceChild(commentNode, nodeToComment)
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Removes all children of the current element.
	''' </summary>
	Public Function removeAllChildElements() As Boolean
		Try
			' Each pass re-counts element children. The first one is selected, the cursor goes
			' back up and that child is removed. Text, CDATA and comment children stay. The
			' selection ends on the element it started from.
			Do While getChildElementCount() > 0
				selectFirstChildElement()

				Dim nodeToRemove As XmlNode = selectedElement

				selectParentElement()
				selectedElement.RemoveChild(nodeToRemove)
			Loop

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the attributes of the current element as dictionary.
	''' </summary>
	Public Function getElementAttributes() As Dictionary(Of String, String)
		Try
			Dim erg As New Dictionary(Of String, String)

			For Each Attribute As XmlAttribute In selectedElement.Attributes
				' Keys are qualified names, including xmlns declarations such as "xmlns:ds".
				erg.Add(Attribute.Name, Attribute.Value)
			Next

			Return erg
		Catch ex As Exception
			_lastError = ex
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the value of the given attribute of the current element.
	''' </summary>
	''' <param name="attributeName">The name of the attribute to get its value from.</param>
	Public Function getElementAttributeValue(ByVal attributeName As String) As String
		Try
			If selectedElement.HasAttribute(attributeName) Then
				' An absent attribute and an attribute with an empty value both return "".
				Return selectedElement.Attributes(attributeName).Value
			End If

			Return ""
		Catch ex As Exception
			_lastError = ex
			Return ""
		End Try
	End Function

	''' <summary>
	''' Returns the value of the current element.
	''' </summary>
	Public Function getElementValue() As String
		Try
			' InnerText joins the text of all descendants, CDATA included.
			Return selectedElement.InnerText
		Catch ex As Exception
			_lastError = ex
			Return ""
		End Try
	End Function

	''' <summary>
	''' Sets the element value as Base64-string.
	''' </summary>
	''' <param name="value">The value to set as byte-array.</param>
	Public Function setElementValueAsBase64(ByVal value() As Byte) As Boolean
		Try
			' Setting InnerText replaces every child node, including child elements and comments.
			' Example: bytes 1, 2, 3 become "AQID".
			selectedElement.InnerText = Convert.ToBase64String(value)

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the current element value as Base64-decoded byte-array.
	''' </summary>
	Public Function getElementValueAsBase64() As Byte()
		Try
			' Text that is not valid Base64 makes this return Nothing. White space inside the text
			' is ignored by the decoder.
			Return Convert.FromBase64String(selectedElement.InnerText)
		Catch ex As Exception
			_lastError = ex
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the absolute XML path of the current element. Does not include a trailing slash!
	''' </summary>
	Public Function getCurrentXmlPath() As String
		' selectParentElement moves the shared cursor, so the starting element is saved here and
		' put back in Finally, even when an exception occurs. Example: with root/a/b selected the
		' result is "root/a/b". Qualified names are used and no position index is added, so
		' repeated siblings give the same path.
		Dim currentElement As XmlElement = Nothing

		Try
			Dim elementToReturn As String
			currentElement = selectedElement
			elementToReturn = SelectedElementName

			Do While selectParentElement()
				elementToReturn = SelectedElementName & "/" & elementToReturn
			Loop

			Return elementToReturn
		Catch ex As Exception
			_lastError = ex
			Return ""
		Finally
			If currentElement IsNot Nothing Then selectedElement = currentElement
		End Try
	End Function

	''' <summary>
	''' Sets the new value of the current element.
	''' </summary>
	''' <param name="value">The value to set.</param>
	Public Function setElementValue(ByVal value As String) As Boolean
		Try
			' Replaces all child nodes, including child elements and comments, with a single text
			' node.
			selectedElement.InnerText = value

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Sets the new comment of the current element.
	''' </summary>
	''' <param name="comment">The comment to set.</param>
	Public Function setElementComment(ByVal comment As String) As Boolean
		Try
			For Each Node As XmlNode In selectedElement.ChildNodes
				If Node.NodeType = XmlNodeType.Comment Then
					Node.Value = comment
					' Exit Try leaves the block without running the AppendChild below and falls
					' through to Return True. Only the first direct child comment is rewritten;
					' any further comments keep their text.
					Exit Try
				End If
			Next

			' Reached only when no child comment exists; the new comment is appended as the last
			' child.
			selectedElement.AppendChild(document.CreateComment(comment))
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Removes all comments from the current element.
	''' </summary>
	Public Function removeElementComment() As Boolean
		Try
			' Walks backwards because ChildNodes is live. Removing index i shifts every later node
			' down by one, and a forward loop would skip the node after each removed comment.
			For i As Integer = selectedElement.ChildNodes.Count - 1 To 0 Step -1
				If selectedElement.ChildNodes(i).NodeType = XmlNodeType.Comment Then
					selectedElement.RemoveChild(selectedElement.ChildNodes(i))
				End If
			Next
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Sets or creates a new element attribute with the specified attribute name and the specified attribute value.
	''' </summary>
	''' <param name="attributeName">The name of the attribute to set (or to create).</param>
	''' <param name="value">The new value of the attribute or the value of the new attribute.</param>
	Public Function setElementAttribute(ByVal attributeName As String, ByVal value As String) As Boolean
		Try
			If Not selectedElement.HasAttribute(attributeName) Then
				selectedElement.Attributes.Append(document.CreateAttribute(attributeName))
			End If

			selectedElement.Attributes(attributeName).Value = value

			'Globale Namespaces mit aktualisieren
			If selectedElement Is document.DocumentElement AndAlso attributeName.StartsWith("xmlns") Then
				If attributeName.Contains(":") Then
					If _documentNamespaces.ContainsKey(attributeName.Split(":"c)(1)) Then
						_documentNamespaces(attributeName.Split(":"c)(1)) = value
					Else
						_documentNamespaces.Add(attributeName.Split(":"c)(1), value)
					End If
				Else
					If _documentNamespaces.ContainsKey("<global>") Then
						_documentNamespaces("<global>") = value
					Else
						_documentNamespaces.Add("<global>", value)
					End If
				End If
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Sets or creates a new element attribute.
	''' </summary>
	''' <param name="prefix">A string containing the prefix for the new attribute.</param>
	''' <param name="localName">The name of the attribute to set (or to create).</param>
	''' <param name="namespaceURI">The URI of the namespace for the attribute.</param>
	''' <param name="value">The new value of the attribute or the value of the new attribute</param>
	Public Function setElementAttribute(ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String, ByVal value As String) As Boolean
		Try
			' Found by local name and namespace URI; the prefix is not compared.
			If Not selectedElement.HasAttribute(localName, namespaceURI) Then
				selectedElement.Attributes.Append(document.CreateAttribute(prefix, localName, namespaceURI))
			End If

			selectedElement.Attributes(localName, namespaceURI).Value = value

			'Globale Namespaces mit aktualisieren
			If selectedElement Is document.DocumentElement Then
				If _documentNamespaces.ContainsKey(prefix) Then
					_documentNamespaces(prefix) = namespaceURI
				Else
					_documentNamespaces.Add(prefix, namespaceURI)
				End If
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes the given attribute from the current element.
	''' </summary>
	''' <param name="attributeName">The name of the attribute to remove.</param>
	Public Function removeElementAttribute(ByVal attributeName As String) As Boolean
		Try
			If selectedElement.HasAttribute(attributeName) Then
				selectedElement.Attributes.Remove(selectedElement.Attributes(attributeName))

				'Globale Namespaces mit aktualisieren
				If selectedElement Is document.DocumentElement AndAlso attributeName.StartsWith("xmlns") Then
					If attributeName.Contains(":") Then
						If _documentNamespaces.ContainsKey(attributeName.Split(":"c)(1)) Then
							_documentNamespaces.Remove(attributeName.Split(":"c)(1))
						End If
					Else
						If _documentNamespaces.ContainsKey("<global>") Then
							_documentNamespaces.Remove("<global>")
						End If
					End If
				End If
			End If

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes all attributes from the current element.
	''' </summary>
	Public Function removeAllElementAttributes() As Boolean
		Try
			selectedElement.Attributes.RemoveAll()

			' On the root all xmlns declarations are gone, so the dictionary starts empty.
			If selectedElement Is document.DocumentElement Then _documentNamespaces = New Dictionary(Of String, String) 'Reset DocumentNamespaces

			Return True
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function
#End Region

	''' <summary>
	''' Searches for a element with the name elementName in the whole document.
	''' Returns TRUE if element was found; the current element will not be changed.
	''' </summary>
	''' <param name="elementName">The element name to search for.</param>
	Public Function searchElementByName(ByVal elementName As String) As Boolean
		Try
			' Reads the whole tree under the root in document order, comparing qualified names
			' only. The reader is separate from the cursor, so the selection does not move.
			Dim Reader As New XmlNodeReader(document.DocumentElement)

			Do While Reader.Read
				If Reader.NodeType = XmlNodeType.Element AndAlso Reader.Name = elementName Then
					Return True
				End If
			Loop

			Return False
		Catch ex As Exception
			_lastError = ex
			Return False
		End Try
	End Function

	Public Function getEscapedString(ByVal text As String) As String
		' Replaces <, >, &, " and ' with entity references. For example, "a<b" becomes "a&lt;b".
		Return Security.SecurityElement.Escape(text)
	End Function
End Class
End Namespace
