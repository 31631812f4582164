' Decides, for each extracted page of a scanned batch, where documents start, which pages are
' attachments and which page type the page should be reclassified to. It works from barcode values
' on the page, barcode properties stored in the document model, and configuration flags.
' OnPageExtracted is the entry point: Prepare4OnPageExtracted locates the page in its document and
' caches the page, its result and regions. On a first pass it then runs BatchPropertiesBarcodes,
' DetectDocSplitter, DetectAttachment and CheckReclassification in that order, while other passes
' only replay saved values through ForceReclassification. State carried from page to page lives in
' fields, so pages must arrive in batch order and EnterNewBatch must run at each new batch;
' PostEvent releases the cached references and reports whether the page type was changed.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore
Imports System.Text.RegularExpressions

Namespace SPAP
    Friend Class PageHandler

        ''' <summary>
        ''' Alternates between 0 and 1 each time a page starts a new document and is written into
        ''' the DocSplitId region of every page, so two consecutive documents never carry the same
        ''' value; it starts at 0, so the first document of a batch gets 1.
        ''' </summary>
        Private DocId_Toggle As Integer
        ''' <summary>
        ''' Last variable splitter barcode accepted by ContainsBarcode2Split; a later page whose
        ''' valid barcode equals it does not start a new document. It is cleared at the first page
        ''' of each document, and on every first pass when gl_VariableBarcodeSameValueIsValid is
        ''' set.
        ''' </summary>
        Private OldDocId As String
        ''' <summary>
        ''' Copy of DocId_Toggle taken at the end of CheckReclassification and written back by
        ''' ForceReclassification on passes that skip detection.
        ''' </summary>
        Private DocId_Toggle_Reuse As Integer
        ''' <summary>
        ''' Snapshot of the barcode region of the last page that went through CheckReclassification;
        ''' ForceReclassification copies it onto pages handled in later passes.
        ''' </summary>
        Private Barcode_Reuse As New DSField
        ''' <summary>
        ''' Page type name of the page that started the current document, stored when bToggle is
        ''' True; CheckReclassification uses it to pull the following pages of that document to the
        ''' same type.
        ''' </summary>
        Private RIDName_Reuse As String
        ''' <summary>
        ''' Outcome of the current OnPageExtracted call: False after Prepare4OnPageExtracted, True
        ''' once any step renamed the page type.
        ''' </summary>
        Private ReturnValue As Boolean

        'Combine airport Batch
        Private ImportedSeparatedBatch As Boolean
        ''' <summary>
        ''' 1-based position of the current page among the pages of its document, computed by
        ''' WhereAmIInDoc; the value 1 marks a document start in several checks.
        ''' </summary>
        Private PageOfDoc As Integer

        ''' <summary>
        ''' Compared with PageOfDoc in DetectAttachment, so 0 means no such page; it is only
        ''' reassigned when WhereAmIInDoc finds the current page.
        ''' </summary>
        Private DocLevelAttachment As Integer ' Filled from Superdoc.Property "AttachmentPage",  if it is not empty it contains the page in the Doc level Propertie
        ''' <summary>
        ''' Value of the page-level "Barcode" property, and below it the document-level one; both
        ''' are emptied for every page by WhereAmIInDoc and injected into the barcode region by
        ''' BatchPropertiesBarcodes.
        ''' </summary>
        Private PagePropertyBarcode As String
        Private DocPropertyBarcode As String
        ''' <summary>
        ''' Set by BatchPropertiesBarcodes when the barcode region it created from the page property
        ''' matches an attachment barcode; DetectAttachment then turns the page into an attachment.
        ''' </summary>
        Private PagePropertyIsAttachmentBarcode As Boolean

        ' Main parameters 
        Private m_Page As Page
        ''' <summary>
        ''' Command passed by the caller; within this class it is only written to the log.
        ''' </summary>
        Private m_lCommand As Integer
        ''' <summary>
        ''' Pass number of the current page; 1 is the first pass, and values of 2 and above change
        ''' which detection steps run.
        ''' </summary>
        Private m_lStep As Integer

        ' References use to speedup access 
        Private Result As RID
        Private Regions As Regions
        ''' <summary>
        ''' True when DetectDocSplitter decided that the current page starts a new document;
        ''' DetectAttachment and CheckReclassification read it for the same page.
        ''' </summary>
        Private bToggle As Boolean
        ''' <summary>
        ''' Set when the current page was recognized as a splitter page, so that DetectDocSplitter
        ''' starts a new document on the next page; cleared at document starts by WhereAmIInDoc.
        ''' </summary>
        Private LastpageDocSplitter As Boolean
        ''' <summary>
        ''' Set when the previous page ended as an attachment; under the conditions in
        ''' DetectAttachment it makes the following pages attachments too.
        ''' </summary>
        Private LastpageAttachment As Boolean
        ''' <summary>
        ''' Barcode entries from the page property "BarcodesFound", each in the form "NAME value";
        ''' emptied for each page and used only by ContainsAttachmentBarcode as a fallback.
        ''' </summary>
        Private XScanClient_FoundBarcodes() As String

        ''' <summary>
        ''' Whether the video coding barcode base page type exists in the configuration; when False,
        ''' the barcode-only first passes and the switch to the barcode page type are skipped.
        ''' </summary>
        Private m_BarcodePageTypeExists As Boolean

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' Runs EnterNewBatch and then forces m_BarcodePageTypeExists to True, so after Reset the
        ''' barcode path counts as available whatever page-type check EnterNewBatch made; only a
        ''' direct EnterNewBatch call leaves the checked value in place.
        ''' </summary>
        Public Sub Reset()
            EnterNewBatch()
            m_BarcodePageTypeExists = True
        End Sub

        ''' <summary>
        ''' True only when gl_SimpleVerifyIfNoTableSearch is set and the context-without-positions
        ''' page type is configured; if the flag is set but the type is missing, every read logs an
        ''' error and yields False.
        ''' </summary>
        Public ReadOnly Property UseSimpleVerifyLayout() As Boolean
            Get
                If SPAP.Config.gl_SimpleVerifyIfNoTableSearch Then
                    If modBooster.App.Config.CID.Pages.ItemExists(SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype) Then
                        Return True
                    Else
                        log_error("UseSingleVerify", "Cannot use Simple verify because appropiate Pagetype '" & SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype & "' does not exist")
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property CurrentPageOfDoc() As Integer
            Get
                ' Every method here uses the same handler: any exception is rethrown as an
                ' ApplicationException, and when it already has an inner exception (typically one
                ' wrapped by a nested call in this class) the stack trace is appended to the
                ' message so it survives the next wrap.
                Try
                    Return PageOfDoc
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Clears all state carried between pages so a new batch starts with toggle 0, no
        ''' remembered barcode or page type, and no pending splitter or attachment. The barcode
        ''' page-type check only runs when FingerprintMapping is loaded; otherwise the previous flag
        ''' value is kept.
        ''' </summary>
        Public Sub EnterNewBatch()
            Try
                DocId_Toggle = 0
                DocId_Toggle_Reuse = 0
                OldDocId = ""
                Barcode_Reuse.Clear()
                RIDName_Reuse = ""
                LastpageDocSplitter = False
                LastpageAttachment = False
                If Not SPAP.FingerprintMapping Is Nothing Then
                    If CoreApplication.Config.CID.PageTypes.ItemExists(SPAP.FingerprintMapping.VideoCoding_Barcode_BasePageType) Then
                        m_BarcodePageTypeExists = True
                    Else
                        m_BarcodePageTypeExists = False
                    End If
                End If
                'All done
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when the page type was changed. Full detection runs on pass 1, and on pass
        ''' 2 only when the barcode field is enabled and the barcode page type exists (the
        ''' barcode-only scan comes first in that setup); every other pass just restores the
        ''' document toggle and barcode saved from the last fully processed page.
        ''' </summary>
        Friend Function OnPageExtracted(Page As Page, iCommand As Integer, iStep As Integer) As Boolean
            Dim SheetToMark As Zendelor.AddIn.DCore.SuperDoc
            Try
                m_Page = Page
                Prepare4OnPageExtracted(m_Page, iCommand, iStep)

                'First manipulate the non barcode pagetype
                ' If not first time (Step > 1) only allow reclassification of barcode regios
                If iStep = 1 Or
                    (iStep = 2 AndAlso SPAP.Config.EnabledFields.Barcode.isEnabled AndAlso
                     m_BarcodePageTypeExists) Then

                    ' The order matters: the property barcodes must be in the region before
                    ' splitter and attachment detection read it, DetectDocSplitter sets bToggle
                    ' before DetectAttachment and CheckReclassification read it, and the
                    ' reclassification sees the names the earlier steps assigned.
                    BatchPropertiesBarcodes()
                    DetectDocSplitter()
                    DetectAttachment()
                    CheckReclassification()
                Else
                    ' No detection here; ForceReclassification re-applies DocId_Toggle_Reuse and
                    ' Barcode_Reuse, which CheckReclassification captured from the last fully
                    ' processed page.
                    ForceReclassification()
                End If

                ' PostEvent clears m_Page, Result and Regions, which is why the code below reads
                ' the Page parameter instead of the cached fields.
                PostEvent()
                If Not ReturnValue Then
                    If SPAP.Config.gl_StaticAttachments AndAlso Not IsNothing(Page.Result) Then
                        ' We have set to set Attachments in the RC by ourself
                        log_debug("OnPageExtracted", "sheet index " & Page.Sheet.SuperDoc.Index & " kind is " & Page.Sheet.SuperDoc.Kind)
                        log_debug("OnPageExtracted", "    type " & Page.Sheet.SuperDoc.UserProperty("Type").ToString() & " pagetype is " & Page.Result.Name)
                        ' A page typed "*" marks every sibling document with a higher Index under
                        ' the same parent as an attachment, not just the next one; this only runs
                        ' when gl_StaticAttachments is set and no step renamed the page.
                        If Page.Result.Name = "*" Then ' Point to mark the next sheet as attachment
                            For Each SheetToMark In Page.Sheet.SuperDoc.Parent.Children
                                If SheetToMark.Index > Page.Sheet.SuperDoc.Index Then
                                    log_debug("OnPageExtracted", "      mark sheet " & SheetToMark.Index & " as attachment")
                                    SheetToMark.Kind = EDocKind.DocKindAttachment
                                End If
                            Next
                        End If
                    End If
                End If
                Return ReturnValue

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Caches the page and pass data, resets ReturnValue and the XScan barcode list, and runs
        ''' WhereAmIInDoc, which fills PageOfDoc and the property barcodes used by the later steps.
        ''' The page type itself is deliberately left untouched.
        ''' </summary>
        Friend Sub Prepare4OnPageExtracted(Page As Page, iCommand As Integer, iStep As Integer)
            Try
                m_Page = Page
                m_lCommand = iCommand
                m_lStep = iStep
                If Not IsNothing(m_Page.Result) Then
                    log_debug("Prepare4OnPageExtracted", "Entering page " & m_Page.Result.Name & " with Step = " & _
                          m_lStep & " and command " & m_lCommand)
                Else
                    log_debug("Prepare4OnPageExtracted", "Entering page " & m_Page.Id & " with Step = " & _
                          m_lStep & " and command " & m_lCommand)
                End If

                ReturnValue = False
                XScanClient_FoundBarcodes = New String() {}

                ' Do not reset the page type

                ' Get the position in Pages
                WhereAmIInDoc()

                'Fill references 
                Result = m_Page.Result
                ' Regions stays Nothing when there is no result; every detection step checks
                ' Result first and exits in that case.
                If Not IsNothing(Result) Then
                    Regions = Result.Regions
                Else
                    Regions = Nothing
                End If


                ' AndAlso binds tighter than OrElse. Traced: pass 1 or 2 with the barcode path
                ' available falls through; pass 3 and above always exits; pass 2 without the
                ' barcode path exits; pass 1 without it falls through. Only the passes that fall
                ' through can clear OldDocId.
                If m_lStep < 3 AndAlso SPAP.Config.EnabledFields.Barcode.isEnabled AndAlso
                    m_BarcodePageTypeExists Then
                    ' Coming from barcode only scan
                ElseIf m_lStep >= 2 OrElse SPAP.Config.EnabledFields.Barcode.isEnabled AndAlso
                    m_BarcodePageTypeExists Then
                    ' Not the first time, keep old barcode
                    Exit Sub
                End If

                ' Forgetting the last splitter barcode lets a page carrying the same valid barcode
                ' start a new document again.
                If SPAP.Config.gl_VariableBarcodeSameValueIsValid Then
                    OldDocId = ""
                End If
                ' A new document never compares its splitter barcode with the one of the previous
                ' document.
                If PageOfDoc = 1 Then
                    OldDocId = ""
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Copies property barcodes into the barcode region, creating it with state Excellent when
        ''' missing or clearing and overwriting it otherwise. The document-level barcode is applied
        ''' after the page-level one, so on page 1 it wins when both are present.
        ''' </summary>
        Friend Sub BatchPropertiesBarcodes()
            Dim MethodLogPhase As String
            Dim BarcodeRegio As Field
            Dim DocLevelBarcode As Field


            Try
                MethodLogPhase = "OnPageExtracted_BatchPropertiesBarcodes"

                If IsNothing(Result) Then
                    Exit Sub
                End If

                PagePropertyIsAttachmentBarcode = False


                If Len(PagePropertyBarcode) > 0 Then
                    log_debug(MethodLogPhase, "Found on page level barcode " & PagePropertyBarcode)
                    ' Only a newly created region is checked for an attachment barcode, and only
                    ' from page 2 onward and when no AttachmentPage property was given; an
                    ' existing region is overwritten without that check.
                    If Not Regions.ItemExists(gFieldMapping.Barcode) Then
                        BarcodeRegio = Regions.Create(gFieldMapping.Barcode, Zendelor.AddIn.DRID.ERegionType.riField).ToField
                        BarcodeRegio.State = EState.EStExcellent
                        BarcodeRegio.Value.Text = PagePropertyBarcode

                        '
                        ' Detect if the newly created region is an Attachment (DetectAttachment will be called before DetectDocSplitter)
                        ' else the PagePropertyBarcode could result in a new document -> do not search for Template only if Regios needs to be created by user
                        If SPAP.Config.gl_AttachmentBarcodeDetection And DocLevelAttachment = 0 Then
                            If PageOfDoc > 1 AndAlso ContainsAttachmentBarcode(BarcodeRegio) Then PagePropertyIsAttachmentBarcode = True
                        End If
                    Else
                        Regions(gFieldMapping.Barcode).ToField.Clear()
                        Regions(gFieldMapping.Barcode).ToField.Value.Text = PagePropertyBarcode
                    End If
                End If

                ' Example: a document property "Barcode" is written into the region of page 1
                ' only; pages 2 and later keep whatever their own region or page property holds.
                If Len(DocPropertyBarcode) > 0 AndAlso PageOfDoc = 1 Then 'Document barcode only allowed from first page in doc
                    log_debug(MethodLogPhase, "Found on doc level barcode " & DocPropertyBarcode)
                    If Not Regions.ItemExists(gFieldMapping.Barcode) Then
                        DocLevelBarcode = Regions.Create(gFieldMapping.Barcode, Zendelor.AddIn.DRID.ERegionType.riField).ToField
                        DocLevelBarcode.State = EState.EStExcellent
                        DocLevelBarcode.Value.Text = DocPropertyBarcode
                    Else
                        Regions(gFieldMapping.Barcode).ToField.Clear()
                        Regions(gFieldMapping.Barcode).ToField.Value.Text = DocPropertyBarcode
                    End If
                End If

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub


        Public Sub DetectAttachment()
            'Test if the barcode region contains the attachment property
            Dim BarcodeRegio As Field
            Dim SPDoc As SuperDoc = Nothing


            Try
                If IsNothing(Result) Then
                    Exit Sub
                End If

                ' And does not short-circuit, so GetPageSuperDoc runs even when bToggle is True. A
                ' page that starts a new document, or whose page-level SuperDoc is not found,
                ' resets LastpageAttachment and is not marked as attachment here.
                If Not bToggle And GetPageSuperDoc(m_Page, SPDoc) Then

                    ' This code has to performed only for past visit detection

                    Dim strOldIsAttachmentPageIndicator As String = gSPCore.LoadDocModelSPAPProperty(SPDoc, "IsAttachmentPageIndicator", "0")

                    ' Check for old scripts relicts FetchBarcode() and DetectAttachment (in this order !)
                    ' In this script is the interpration reversed !!! SPDETATT_IsAttachmentPage set to 0 means attachment,
                    ' 1 or not set means no attachment !


                    If SPAP.Config.gl_AttachmentBarcodeDetection Then
                        ' Later rules override earlier ones for the stored indicator: barcode or
                        ' source page type store "1", while the carry-over rule below stores "0",
                        ' and the loaded value (default "0") is kept when no rule fires.
                        If Regions.ItemExists(gFieldMapping.Barcode) Then
                            BarcodeRegio = Regions(gFieldMapping.Barcode).ToField
                            If (ContainsAttachmentBarcode(BarcodeRegio)) Then
                                Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType
                                strOldIsAttachmentPageIndicator = "1"
                            End If
                        End If
                    End If

                    If PageTypeIsAttachment(Result) Then
                        Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType ' To bde able to reclassify after all pages are imported
                        strOldIsAttachmentPageIndicator = "1"
                    End If

                    ' Som customers want to mark ALL following pages as attachments (not only the first page after invalid break)
                    If (Not SPAP.Config.gl_DocSplitBarcodeDetection And Not SPAP.Config.gl_VariableBarcodeDocumentSplittingDetection Or m_lStep > 1) AndAlso LastpageAttachment Then
                        Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType
                        strOldIsAttachmentPageIndicator = "0"
                    End If

                    ' Set the attachmentpage if the Property barcode suggest to do so
                    If PageOfDoc = DocLevelAttachment Then
                        Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType
                    End If

                    If PagePropertyIsAttachmentBarcode Then
                        Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType
                    End If

                    ' Any route to the attachment target name, including a name assigned by an
                    ' earlier step, marks the following page as a candidate for the carry-over
                    ' rule above.
                    If Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType Then
                        LastpageAttachment = True
                        log_debug("OnPageExtracted_DetectAttachment", "Found attachment and marked it")
                    End If

                    ' The indicator is written back to the page-level SuperDoc on every first-pass
                    ' visit of a non-starting page, so later visits read the latest value.
                    gSPCore.SaveDocModelSPAPProperty(SPDoc, "IsAttachmentPageIndicator", strOldIsAttachmentPageIndicator, False)

                Else
                    LastpageAttachment = False
                End If

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Decides whether the current page starts a new document and writes the resulting 0/1
        ''' toggle into the DocSplitId region. Sources, in order: barcodes in the barcode region, a
        ''' fingerprinted splitter page type, the page after a splitter page, and finally the page
        ''' position within its document.
        ''' </summary>
        Friend Sub DetectDocSplitter()
            Dim BarcodeRegio As Field
            Dim DocSplitID As Field
            Dim bFixDoc As Boolean

            Try
                If IsNothing(Result) Then
                    Exit Sub
                End If

                bToggle = False
                '
                ' Detect page where the new Docnumber starts
                '
                '   Page 1 - Docid=1
                '   Page 2 - generic barcode 
                '   Page 3 - Docid=1
                '   Page 4 - Docid=4  ==> a new document splitter for document 2 with spid=4 found
                '   Page 5 - generic barcode+111
                '   Page 6 - Docid=4
                '   Page n - Docid=4  ==> same document splitter does not indicate new document
                '   Page 7 - Docid=3  ==> new document splitter with spid=3 for document 7 started

                'CID Splitter to be detected
                If (SPAP.Config.gl_DocSplitBarcodeDetection _
                        Or SPAP.Config.gl_VariableBarcodeDocumentSplittingDetection) AndAlso
                        Regions.ItemExists(gFieldMapping.Barcode) Then
                    BarcodeRegio = Regions(gFieldMapping.Barcode).ToField
                    bToggle = ContainsBarcode2Split(BarcodeRegio, bFixDoc)
                    ' A fixed splitter barcode only renames the page to the splitter type when
                    ' fixed detection is enabled; a variable splitter barcode only sets bToggle.
                    If bFixDoc And SPAP.Config.gl_DocSplitBarcodeDetection Then
                        Result.Name = SPAP.FingerprintMapping.DocSplitter_PageType
                        LastpageDocSplitter = True
                    End If
                End If

                If SPAP.Config.gl_DocSplitterWithFingerprint Then
                    If Result.Name.Contains(SPAP.FingerprintMapping.DocSplitterBasePagetype) Then
                        ' this control divider is the first page
                        ' of the document ==> divider is detected
                        bToggle = True
                        LastpageDocSplitter = True
                    End If
                End If

                ' The page right after a splitter page starts the document, unless its own name
                ' still contains the splitter base name; the flag is then cleared so only one page
                ' toggles.
                If Not Result.Name.Contains(SPAP.FingerprintMapping.DocSplitterBasePagetype) AndAlso LastpageDocSplitter Then
                    ' this control divider is not the first page
                    ' of the document but the former page was
                    ' ==> divider is detected 
                    bToggle = True
                    LastpageDocSplitter = False
                End If


                ' In a combined batch imported from separate subsets the document boundaries
                ' already exist, so only PageOfDoc decides and barcode or splitter results are
                ' discarded. Otherwise the first page of a document always toggles in addition to
                ' what was detected.
                If ImportedSeparatedBatch Then
                    If PageOfDoc = 1 Then
                        bToggle = True 'start for new doc
                    Else
                        bToggle = False 'Doc is already started
                    End If
                Else
                    If PageOfDoc = 1 Then
                        bToggle = True
                    End If
                End If

                If bToggle Then
                    ' Example: toggle 0 at batch start, so page 1 of document A gets 1, a splitter
                    ' page starting document B gets 0, and the next start gets 1 again.
                    DocId_Toggle = (DocId_Toggle + 1) Mod 2
                    ' Use this toggle mechanism to change document
                    ' This makes it possible to document svbarcode regio values with pages when starting a new document 
                    ' while going back .. (reclass)
                    ' the code in saving (x4d.scp) need to be manipulated to get 0 => int 0 and 1 => int 1 when saving a value
                    ' otherwise the document navigator will not show new documents correct (if 2 docs after each other have the same
                    ' value it is not shown in docnav in page thumbnell
                    RIDName_Reuse = Result.Name
                End If


                If Regions.ItemExists(gFieldMapping.DocSplitId) Then
                    DocSplitID = Regions(gFieldMapping.DocSplitId).ToField
                Else
                    DocSplitID = Regions.Create(gFieldMapping.DocSplitId, Zendelor.AddIn.DRID.ERegionType.riField).ToField
                    DocSplitID.State = EState.EStExcellent
                End If
                ' The integer is converted to the text "0" or "1" for the region value.
                DocSplitID.Value.Text = DocId_Toggle

                log_debug("DetectDocSplitter", "Set toggle " & DocId_Toggle & " for current page (" & bToggle & ")")

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Aligns the page type of non-starting pages with the first page of their document, resets
        ''' a document-starting attachment to a context type, and maps video coding and splitter
        ''' types to the verification type to use. It ends by saving the toggle and barcode for
        ''' ForceReclassification.
        ''' </summary>
        Public Sub CheckReclassification()
            Try
                If IsNothing(Result) Then
                    Exit Sub
                End If

                log_debug("OnPageExtracted_CheckReclassification_lStep1", "Pagetype:" & Result.Name)
                ' And binds tighter than Or, so the splitter alternative only counts on pass 1
                ' without fingerprint splitting, while the four verification types match on any
                ' pass. Example: RIDName_Reuse is ConTextWithPositions and page 2 is classified as
                ' another type, so the Else branch renames page 2 to ConTextWithPositions.
                If Not bToggle And Result.Name <> SPAP.FingerprintMapping.Attachment_Target_PageType Then
                    ' This is no new documentstart and this is not the first page after an detected attachment
                    If Result.Name = SPAP.FingerprintMapping.VideoCoding_PageType Or
                        Result.Name = SPAP.FingerprintMapping.VideoCoding_Barcode_PageType Or
                        Result.Name = SPAP.FingerprintMapping.ConTextWithPositions_Pagetype Or
                        Result.Name = SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype Or
                        (Result.Name = SPAP.FingerprintMapping.DocSplitter_PageType Or
                        Result.Name = SPAP.FingerprintMapping.DocSplitterBasePagetype) And
                        m_lStep = 1 And Not SPAP.Config.gl_DocSplitterWithFingerprint Then
                        ' This is the FIRST CALL of OnPageExtracted (step)
                        If RIDName_Reuse = SPAP.FingerprintMapping.VideoCoding_PageType Or
                            RIDName_Reuse = SPAP.FingerprintMapping.VideoCoding_Barcode_PageType Or
                            RIDName_Reuse = SPAP.FingerprintMapping.ConTextWithPositions_Pagetype Or
                             RIDName_Reuse = SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype Then
                            ' should never happen ==> nothing to do (bug fix in previous release)
                        ElseIf m_lStep > 1 Then
                            ' Reached on a later pass when the page already has a verification
                            ' type but the document's first page had another type; the page is set
                            ' back to that first-page type.
                            log_debug("OnPageExtracted_CheckReclassification_lStep1", "Force re-classify from " & Result.Name & " -> " & RIDName_Reuse)
                            Result.Name = RIDName_Reuse
                            ReturnValue = True
                        End If
                    Else
                        ' try to set back if it should be another RID type 
                        If RIDName_Reuse = SPAP.FingerprintMapping.VideoCoding_PageType Or
                            RIDName_Reuse = SPAP.FingerprintMapping.VideoCoding_Barcode_PageType Or
                            RIDName_Reuse = SPAP.FingerprintMapping.ConTextWithPositions_Pagetype Or
                             RIDName_Reuse = SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype Then
                            ' Page perform a reclassificaiton
                            log_debug("OnPageExtracted_CheckReclassification_lStep1", "Force re-classify from " & Result.Name & " -> " & RIDName_Reuse)
                            Result.Name = RIDName_Reuse
                            ReturnValue = True
                        End If
                    End If
                End If

                ' A page that both starts a document and was marked as attachment becomes a
                ' context type instead, and that type becomes the document's reference type for
                ' the following pages.
                If bToggle And Result.Name = SPAP.FingerprintMapping.Attachment_Target_PageType Then
                    ' Force first after doc splitter or bug fix ==> Set it to the default value !
                    ' The deafault is now context and not rid but we will not change this here !
                    ' Bug fix detection only for your information ...
                    log_error("OnPageExtracted_CheckReclassification_lStep1",
                        "First page was defined as attachment, try to re-classify page:(" & Result.Name & " -> " &
                        CStr(IIf(SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On And UseSimpleVerifyLayout,
                                SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype,
                                SPAP.FingerprintMapping.ConTextWithPositions_Pagetype)) & ")")
                    ' IIf evaluates both arguments, and And does not short-circuit, so
                    ' UseSimpleVerifyLayout is read (and may log) even when table search is on.
                    ' The simple layout is chosen only with table search not in TS_On mode and the
                    ' simple page type available.
                    Result.Name = IIf(SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On And UseSimpleVerifyLayout,
                                        SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype,
                                        SPAP.FingerprintMapping.ConTextWithPositions_Pagetype)
                    RIDName_Reuse = Result.Name
                    ReturnValue = True
                End If

                'If Part of DocMgmt V5  and not more used because we classify now min pagetypen. This results also in more detection of barcodes
                ' i.e. invoicedate detection for first pages !
                ' Verify and Fallbackmode is possible without Barcodes (particularly in VarBarcode Scripts !)
                If Result.Name = SPAP.FingerprintMapping.VideoCoding_BasePageType Or
                 Result.Name = SPAP.FingerprintMapping.VideoCoding_PageType Or
                 Result.Name = SPAP.FingerprintMapping.VideoCoding_Barcode_BasePageType Or Result.Name = SPAP.FingerprintMapping.VideoCoding_Barcode_PageType Or
                 (Result.Name = SPAP.FingerprintMapping.DocSplitter_PageType Or
                 Result.Name = SPAP.FingerprintMapping.DocSplitterBasePagetype) And
                 m_lStep = 1 And Not SPAP.Config.gl_DocSplitterWithFingerprint Then
                    ' Set manual RID unavailable flag
                    If (Result.Name = SPAP.FingerprintMapping.VideoCoding_BasePageType OrElse
                        Result.Name = SPAP.FingerprintMapping.VideoCoding_PageType OrElse
                        Result.Name = SPAP.FingerprintMapping.DocSplitter_PageType OrElse
                        Result.Name = SPAP.FingerprintMapping.DocSplitterBasePagetype) AndAlso
                        SPAP.Config.EnabledFields.Barcode.isEnabled AndAlso
                        m_BarcodePageTypeExists Then
                        ' Video coding and splitter types go to the barcode page type when the
                        ' barcode path is available; the barcode types themselves fail this inner
                        ' test and go to the context type in the Else branch.
                        Result.Name = SPAP.FingerprintMapping.VideoCoding_Barcode_PageType
                        ReturnValue = True
                    Else
                        log_debug("OnPageExtracted_CheckReclassification_lStep1",
                            "Normale force of re-classify from " & Result.Name & " -> " &
                                      CStr(IIf(SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On And UseSimpleVerifyLayout,
                                            SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype,
                                            SPAP.FingerprintMapping.ConTextWithPositions_Pagetype)))
                        Result.Name = IIf(SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On And UseSimpleVerifyLayout,
                                            SPAP.FingerprintMapping.ContextWithoutPositions_Pagetype,
                                            SPAP.FingerprintMapping.ConTextWithPositions_Pagetype)
                        ReturnValue = True
                    End If
                End If

                ' Saved on every call that has a result, so the snapshot always comes from the
                ' most recent fully processed page.
                DocId_Toggle_Reuse = DocId_Toggle
                Barcode_Reuse.Clear()
                If Regions.ItemExists(gFieldMapping.Barcode) Then
                    Barcode_Reuse.Assign(Regions(gFieldMapping.Barcode).ToField)
                End If

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Used on passes that skip detection: writes the saved toggle into DocSplitId and copies
        ''' the saved barcode field onto the page. The barcode region is created only when the
        ''' snapshot has text; an existing region is overwritten even with an empty snapshot.
        ''' </summary>
        Public Sub ForceReclassification()

            Dim DocSplitId As Field
            Dim BarcodeRegio As Field

            Try
                If IsNothing(Result) Then
                    Exit Sub
                End If
                'Set document splitter and restore splitter barcode
                If Regions.ItemExists(gFieldMapping.DocSplitId) Then
                    DocSplitId = Regions(gFieldMapping.DocSplitId).ToField
                Else
                    DocSplitId = Regions.Create(gFieldMapping.DocSplitId, Zendelor.AddIn.DRID.ERegionType.riField).ToField
                    DocSplitId.State = EState.EStExcellent
                End If
                DocSplitId.Value.Text = DocId_Toggle_Reuse

                If Barcode_Reuse.Value.Text <> "" Or Regions.ItemExists(gFieldMapping.Barcode) Then
                    If Not Regions.ItemExists(gFieldMapping.Barcode) Then
                        BarcodeRegio = Regions.Create(gFieldMapping.Barcode, Zendelor.AddIn.DRID.ERegionType.riField).ToField
                        ' This is the fromer if before the a region must be NS before it gets a value
                        BarcodeRegio.State = EState.EStExcellent
                    Else
                        BarcodeRegio = Regions(gFieldMapping.Barcode).ToField
                    End If
                    Barcode_Reuse.CopyTo(BarcodeRegio)
                End If

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Logs the final page type and result, then drops the cached page, result and regions so
        ''' no page is held past this call; a later step needs a new Prepare4OnPageExtracted first.
        ''' </summary>
        Public Function PostEvent() As Boolean
            Try
                If Not IsNothing(m_Page.Result) Then
                    log_debug("PostEvent", "Leaving page " & m_Page.Result.Name & " with Step = " &
                              m_lStep & " and  " & ReturnValue)
                Else
                    log_debug("PostEvent", "Leaving page " & m_Page.Id & " with Step = " &
                          m_lStep & " and " & ReturnValue)
                End If

                m_Page = Nothing
                Result = Nothing
                Regions = Nothing

                Return ReturnValue
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Turns a combined barcode value into distinct alternatives, removing empty and duplicate
        ''' entries; the field value is replaced only when exactly one distinct barcode remains,
        ''' otherwise it keeps the combined text.
        ''' </summary>
        Friend Sub SplitBarcodesToAlternatives(ByVal oBarcodeRegio As Field)
            Dim bFrontEnd As Boolean
            Dim BarcodeArr() As String
            Dim s As String
            Dim DistinctList As List(Of String)
            Dim Alternative As Value
            Dim sBarcodeValue As String ' Hold the old Barcode Value

            Try
                DistinctList = New List(Of String)

                sBarcodeValue = oBarcodeRegio.Value.Text
                oBarcodeRegio.Alternatives.Clear()
                If sBarcodeValue = "" Then Exit Sub

                bFrontEnd = False
                ' Values containing ";" use the front-end format "NAME value;NAME value"; any
                ' other value is split on the character U+E000.
                If InStr(sBarcodeValue, ";") > 0 Then
                    'Front end barcode values with preceiding source location fused by ;
                    BarcodeArr = Split(sBarcodeValue, ";")
                    bFrontEnd = True
                Else
                    'Server(indexserver) barcode values with preceiding access character
                    BarcodeArr = Split(sBarcodeValue, ChrW(&HE000))
                End If


                For Each s In BarcodeArr
                    ' Only the second space-separated token is kept. Example: "BARCODE1
                    ' 123;BARCODE2 123" yields "123" twice, one distinct value, so the field value
                    ' becomes "123".
                    If bFrontEnd AndAlso InStr(s, " ") > 0 Then
                        ' String might contain a i.e. BARCODE1 15115 where BARCODE1 is the known
                        s = Split(s, " ")(1)
                    End If
                    If Not s = "" And Not DistinctList.Contains(s) Then
                        DistinctList.Add(s)
                    End If
                Next

                log_debug("SplitBarcodesToAlternatives", "Found " & DistinctList.Count & " diffrent barcodes")

                ' Fill alternatives with the distinct list 
                For Each s In DistinctList
                    Alternative = oBarcodeRegio.Alternatives.Create
                    Alternative.Text = s
                    If DistinctList.Count = 1 Then
                        oBarcodeRegio.Value.Text = s
                    End If
                Next

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when a barcode in the region starts a new document; bFixDiv reports whether
        ''' a configured fixed splitter matched. On a match the region value is replaced by the
        ''' single matching barcode, which the attachment check in DetectAttachment then sees. On an
        ''' empty value bFixDiv is left as passed.
        ''' </summary>
        Friend Function ContainsBarcode2Split(ByVal oBarcodeRegio As Field, ByRef bFixDiv As Boolean) As Boolean
            Dim sBarcodeValue As String ' Hold the old Barcode Value
            Dim BarcodeArr() As String
            Dim bFoundPageDivider As Boolean
            Dim bFrontEnd As Boolean
            Dim Barcode As String
            Dim FixDeviderArr() As String
            Dim i As Integer

            Try
                bFoundPageDivider = False
                sBarcodeValue = oBarcodeRegio.Value.Text
                If sBarcodeValue = "" Then GoTo ContainsBarcode2Split_Exit

                bFrontEnd = False
                If InStr(sBarcodeValue, ";") > 0 Then
                    'Front end barcode values with preceiding source location fused by ;
                    BarcodeArr = Split(sBarcodeValue, ";")
                    bFrontEnd = True

                    ' Unlike SplitBarcodesToAlternatives, everything after the first space is kept
                    ' and trimmed. Example: "BARCODE1 12 34" becomes "12 34".
                    For i = LBound(BarcodeArr) To UBound(BarcodeArr)
                        If InStr(BarcodeArr(i), " ") > 0 Then
                            ' BufString = BARCODE1 = 99
                            BarcodeArr(i) = Trim(Mid(BarcodeArr(i), InStr(BarcodeArr(i), " ")))
                        End If
                    Next
                Else
                    'Server(indexserver) barcode values with preceiding access character
                    BarcodeArr = Split(sBarcodeValue, ChrW(&HE000))
                End If

                bFixDiv = False
                'Search for fix document divider
                If (SPAP.Config.gl_DocSplitterBarcodes <> "" And SPAP.Config.gl_DocSplitBarcodeDetection) Then
                    FixDeviderArr = Split(SPAP.Config.gl_DocSplitterBarcodes, " ")
                    For i = LBound(FixDeviderArr) To UBound(FixDeviderArr)
                        For Each Barcode In BarcodeArr
                            If InStr(Barcode, FixDeviderArr(i)) = 1 Then
                                'Fix document divider found
                                bFoundPageDivider = True
                                bFixDiv = True
                                oBarcodeRegio.Value.Text = Barcode
                                LogMessage("ContainsBarcode2Split", "Found fix document divider " & Barcode, False, ELogMsgCategory.crMsgDebug)
                                GoTo ContainsBarcode2Split_Exit
                            End If
                        Next Barcode
                    Next i
                End If

                ' Search for variable document divider
                If SPAP.Config.gl_VariableBarcodeDocumentSplittingDetection Then
                    'Search for begin document divider
                    For Each Barcode In BarcodeArr

                        ' Check Attachmentbarcode first, this is important because in a few batches a splitter barcode could be used as
                        ' attachment barcode and so a splitter was detected which was eigther not intended or wrong !
                        If ContainsAttachmentBarcode(oBarcodeRegio) Then
                            ' The attachment test looks at the whole region, not at the current
                            ' barcode, so any attachment barcode on the page prevents variable
                            ' splitting; fixed splitters found above are not affected.
                            bFoundPageDivider = False
                            GoTo ContainsBarcode2Split_Exit
                        End If

                        ' An empty pattern accepts every barcode; otherwise the whole barcode must
                        ' match, case-insensitively.
                        Dim isBarcodeValid As Boolean = False
                        If SPAP.Config.gl_ValidVariableBarcodeRE = "" Then
                            isBarcodeValid = True
                        Else
                            isBarcodeValid = OPE_MatchRegExp(SPAP.Config.gl_ValidVariableBarcodeRE, Barcode, False)
                        End If

                        ' Example from the trace above: page 1 barcode "1" differs from the empty
                        ' OldDocId and starts a document; page 3 with "1" again does not; page 4
                        ' with "4" does and becomes the new OldDocId.
                        If isBarcodeValid AndAlso OldDocId <> Barcode Then
                            ' Fount a possible id (Trained Barcode ID)
                            OldDocId = Barcode
                            oBarcodeRegio.Value.Text = Barcode
                            LogMessage("ContainsBarcode2Split", "Found valid barcode on page " & Barcode & " which matched RE: " & SPAP.Config.gl_ValidVariableBarcodeRE, False, ELogMsgCategory.crMsgDebug)
                            bFoundPageDivider = True
                            GoTo ContainsBarcode2Split_Exit
                        End If
                    Next Barcode
                End If


ContainsBarcode2Split_Exit:

                ContainsBarcode2Split = bFoundPageDivider

            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Wraps the pattern in ^( )$ so the entire value must match. Example: pattern \d{6}
        ''' accepts "123456" but not "A123456". An invalid pattern throws and is rethrown as
        ''' ApplicationException.
        ''' </summary>
        Private Function OPE_MatchRegExp(ByVal sPattern As String, ByVal sValue As String, ByVal bCaseSensitive As Boolean) As Boolean
            Dim bValidPattern As Boolean
            Dim RegularEx As System.Text.RegularExpressions.Regex

            Try
                bValidPattern = False

                If bCaseSensitive Then
                    RegularEx = New System.Text.RegularExpressions.Regex("^(" & sPattern & ")$")
                Else
                    RegularEx = New System.Text.RegularExpressions.Regex("^(" & sPattern & ")$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                End If

                bValidPattern = RegularEx.IsMatch(sValue)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
            Return bValidPattern
        End Function

        ''' <summary>
        ''' A page barcode matches when it begins with one of the configured attachment values; the
        ''' XScan list, checked afterwards, needs an exact value match. An empty region returns
        ''' False before the XScan list is consulted.
        ''' </summary>
        Private Function ContainsAttachmentBarcode(ByVal oBarcodeRegio As Field) As Boolean
            ' Will return true if the Barcodeoregio contains one of the attachment values separate by space
            Dim sBarcodeValue As String ' Hold the old Barcode Value
            Dim BarcodeArr() As String
            Dim i As Integer
            Dim j As Integer

            Try
                ContainsAttachmentBarcode = False
                sBarcodeValue = oBarcodeRegio.Value.Text
                If sBarcodeValue = "" Then
                    ContainsAttachmentBarcode = False
                    GoTo ContainsAttachmentBarcode_Exit
                End If

                ' The front-end entries keep only the second space-separated token here, as in
                ' SplitBarcodesToAlternatives.
                If InStr(sBarcodeValue, ";") > 0 Then
                    'Front end barcode values with preceiding source location fused by ;
                    BarcodeArr = Split(sBarcodeValue, ";")
                    For i = LBound(BarcodeArr) To UBound(BarcodeArr)
                        If InStr(BarcodeArr(i), " ") > 0 Then
                            ' BufString = BARCODE1 = 99
                            BarcodeArr(i) = Split(BarcodeArr(i), " ")(1)
                        End If
                    Next
                Else
                    'Server(indexserver) barcode values with preceiding access character
                    BarcodeArr = Split(sBarcodeValue, ChrW(&HE000))
                End If

                Dim AttachmentBarcodesArr() As String
                ' Check if we have quoted Barcodevalue 
                If SPAP.Config.gl_BarcodeAttachmentvalue.Contains("""") Then
                    ' Quoted configuration is split on a closing quote followed by ";". Example:
                    ' "AT 1";"AT 2" gives two pieces, and stripping quotes from both ends leaves
                    ' AT 1 and AT 2, so values may contain spaces.
                    AttachmentBarcodesArr = Split(SPAP.Config.gl_BarcodeAttachmentvalue, """;")
                    For j = 0 To AttachmentBarcodesArr.Length - 1
                        AttachmentBarcodesArr(j) = AttachmentBarcodesArr(j).TrimEnd(""""c).TrimStart(""""c)
                    Next
                Else
                    AttachmentBarcodesArr = Split(SPAP.Config.gl_BarcodeAttachmentvalue, " ")
                End If

                ' Empty configured values are skipped, so a trailing separator cannot match every
                ' barcode.
                For j = LBound(AttachmentBarcodesArr) To UBound(AttachmentBarcodesArr)
                    For i = LBound(BarcodeArr) To UBound(BarcodeArr)
                        'Check for attachment barcode
                        If AttachmentBarcodesArr(j) <> "" AndAlso InStr(BarcodeArr(i), AttachmentBarcodesArr(j)) = 1 Then
                            log_debug("ContainsAttachmentBarcode", "Found matching attachment barcode " & BarcodeArr(i))
                            ContainsAttachmentBarcode = True
                            GoTo ContainsAttachmentBarcode_Exit
                        End If
                    Next i
                Next


                ' The list is filled by WhereAmIInDoc only when the page has no "Barcode"
                ' property, and its entries without a space are ignored.
                If SPAP.Config.gl_BarcodeAttachmentUsePropertyBarcodesFound AndAlso Not IsNothing(XScanClient_FoundBarcodes) Then
                    ' Check for the Property Barcodes Found from Xscan renamefields.v8s script
                    For j = LBound(AttachmentBarcodesArr) To UBound(AttachmentBarcodesArr)
                        For i = LBound(XScanClient_FoundBarcodes) To UBound(XScanClient_FoundBarcodes)

                            ' Format in XScanClient_FoundBarcodes() is with a leading Barcodename: BARCODE1 99187815815154
                            If InStr(XScanClient_FoundBarcodes(i), " ") > 0 Then
                                Dim buf() As String = Split(XScanClient_FoundBarcodes(i), " ")
                                ' This is the barcodevalue for barcode set in XScan
                                If buf(1) = AttachmentBarcodesArr(j) Then
                                    log_debug("ContainsAttachmentBarcode", "Found matching attachment barcode in BarcodesFound property with: " & buf(1))
                                    ContainsAttachmentBarcode = True
                                    GoTo ContainsAttachmentBarcode_Exit
                                End If
                            End If
                        Next i
                    Next
                End If

ContainsAttachmentBarcode_Exit:

                Exit Function
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Exact, case-sensitive comparison of the page type name with each configured attachment
        ''' source page type.
        ''' </summary>
        Private Function PageTypeIsAttachment(ByVal oRid As RID) As Boolean
            ' Will return true if the pagetype is an Attachment source (usaly invoice, credit, ..)
            Dim i As Integer

            Try
                For i = LBound(SPAP.FingerprintMapping.AttachmentSourcePagetyps) To UBound(SPAP.FingerprintMapping.AttachmentSourcePagetyps)
                    If oRid.Name = SPAP.FingerprintMapping.AttachmentSourcePagetyps(i) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Walks job SuperDoc, its children, their documents and their pages to find the current
        ''' sheet, counting non-null pages to get PageOfDoc and loading the page and document
        ''' barcode properties. If the sheet is not found, the properties stay empty and PageOfDoc
        ''' keeps the count of the last document walked.
        ''' </summary>
        Private Sub WhereAmIInDoc()
            Dim sDocId As String
            Dim SDoc As SuperDoc
            Dim sBuf As String
            Dim sI As SuperDoc
            Dim SC As SuperDoc

            Try
                PageOfDoc = 0
                PagePropertyBarcode = ""
                DocPropertyBarcode = ""
                ImportedSeparatedBatch = False

                sDocId = ""
                If Not CoreApplication.CurrentJob Is Nothing Then
                    If Not CoreApplication.CurrentJob.SuperDoc Is Nothing Then
                        SDoc = CoreApplication.CurrentJob.SuperDoc
                        ' The subset check only runs when the configuration defines a job-level
                        ' "Subset" property; a value containing either configured subset name,
                        ' ignoring case, marks a combined batch.
                        If CoreApplication.Config.DocPropertyExists(EDocPropertyLevel.DocPropLevelJob, "Subset") Then
                            'Look for more than one batch
                            If Not IsNothing(SDoc.UserProperty("Subset")) Then
                                If InStr(UCase(CStr(SDoc.UserProperty("Subset"))), UCase(SPAP.FingerprintMapping.SubSet1)) > 0 Then
                                    'Combined batches
                                    ImportedSeparatedBatch = True
                                    log_debug("WhereAmIInDoc", "Flag 1 for divided batch is set")
                                Else
                                    If InStr(UCase(CStr(SDoc.UserProperty("Subset"))), UCase(SPAP.FingerprintMapping.SubSet2)) > 0 Then
                                        'Combined batches
                                        ImportedSeparatedBatch = True
                                        log_debug("WhereAmIInDoc", "Flag 2 for divided batch is set")
                                    Else
                                        ImportedSeparatedBatch = False
                                        log_debug("WhereAmIInDoc", "Flag for divided batch is not set")
                                    End If
                                End If
                            Else
                                'Single batch
                                ImportedSeparatedBatch = False
                                log_debug("WhereAmIInDoc", "Flag for divided batch is not set")
                            End If

                        End If

                        For Each SDocChild As SuperDoc In SDoc.Children
                            For Each SC In SDocChild.Children
                                ' The counter restarts for every document, so it ends as the
                                ' 1-based position inside the document that holds the sheet.
                                PageOfDoc = 0
                                sBuf = "" 'Set to id of Sheet (is an doc or a page)
                                If Not SC Is Nothing AndAlso SC.Children.Count > 0 Then
                                    For Each sI In SC.Children
                                        If (Not (sI Is Nothing)) AndAlso (Not (m_Page.Sheet Is Nothing)) Then
                                            PageOfDoc = PageOfDoc + 1
                                            If m_Page.Sheet.Id = sI.Id Then
                                                'Found us in  document
                                                ' Get also the pagelevel barcode for later use
                                                sDocId = m_Page.Sheet.Id
                                                PagePropertyBarcode = gSPCore.LoadDocModelProperty(sI, "Barcode", "")
                                                If PagePropertyBarcode <> "" Then
                                                    LogMessage("WhereAmIInDoc", "Found barcode on page level : " & PagePropertyBarcode, False, ELogMsgCategory.crMsgDebug)
                                                End If


                                                ' The XScan fallback list is loaded only when the
                                                ' page has no barcode property; otherwise it stays
                                                ' as emptied in Prepare4OnPageExtracted.
                                                If PagePropertyBarcode = "" Then
                                                    ' Fallback to detect the barcodes found by xscanclient ( property will be created by xscan renamefield.v8s script)
                                                    Dim BarcodesFound As String = gSPCore.LoadDocModelProperty(sI, "BarcodesFound", "")
                                                    If BarcodesFound <> "" Then
                                                        XScanClient_FoundBarcodes = Split(BarcodesFound, ";")
                                                        log_debug("WhereAmIInDoc", "Found BarcodesFound on page property with " & BarcodesFound)
                                                    Else
                                                        XScanClient_FoundBarcodes = New String() {}
                                                    End If
                                                End If


                                                ' The first page of a document clears both
                                                ' carry-over flags, so an attachment or splitter at
                                                ' the end of one document cannot affect the next.
                                                If PageOfDoc = 1 Then
                                                    ' This is a new document reset Attachment flag
                                                    LastpageAttachment = False
                                                    LastpageDocSplitter = False
                                                End If

                                                DocPropertyBarcode = gSPCore.LoadDocModelProperty(SC, "Barcode", "")
                                                If DocPropertyBarcode <> "" Then
                                                    LogMessage("WhereAmIInDoc", "Found barcode on doc level : " & DocPropertyBarcode, False, ELogMsgCategory.crMsgDebug)
                                                End If

                                                ' Detect the AttachmentPage property from fingerprint
                                                DocLevelAttachment = 0
                                                Dim AttachmentPagePropertyValue As String
                                                AttachmentPagePropertyValue = gSPCore.LoadDocModelProperty(SC, "AttachmentPage", "")
                                                If AttachmentPagePropertyValue <> "" Then
                                                    log_debug("WhereAmIInDoc", "Found AttachmentPage property: " & AttachmentPagePropertyValue)
                                                    ' Only a numeric AttachmentPage value is used;
                                                    ' anything else leaves DocLevelAttachment at 0,
                                                    ' meaning no attachment page.
                                                    If MyIsNumeric(AttachmentPagePropertyValue) Then
                                                        DocLevelAttachment = CInt(AttachmentPagePropertyValue)
                                                        If DocLevelAttachment > 0 Then
                                                            LogMessage("WhereAmIInDoc", "Found Attachmentlevel barcode on doc level : " & DocLevelAttachment, False, ELogMsgCategory.crMsgDebug)
                                                        End If
                                                    End If
                                                End If

                                                log_debug("WhereAmIInDoc", "Page is " & PageOfDoc & " Page of the document and has id = " & sDocId)

                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                End If
                            Next SC
                        Next SDocChild
                    End If
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same three-level walk as WhereAmIInDoc and returns the page-level SuperDoc of
        ''' the sheet through PageSuperDoc; returns False with PageSuperDoc Nothing when there is no
        ''' current job or the sheet is not found.
        ''' </summary>
        Private Function GetPageSuperDoc(oPage As Page, ByRef PageSuperDoc As SuperDoc) As Boolean
            Try
                GetPageSuperDoc = False
                PageSuperDoc = Nothing
                If (Not CoreApplication.CurrentJob Is Nothing AndAlso Not CoreApplication.CurrentJob.SuperDoc Is Nothing) Then
                    With CoreApplication.CurrentJob.SuperDoc
                        For Each SDocChild As SuperDoc In .Children
                            For Each SC As SuperDoc In SDocChild.Children
                                If Not SC Is Nothing AndAlso SC.Children.Count > 0 Then
                                    For Each SP As SuperDoc In SC.Children
                                        If (Not (SP Is Nothing) AndAlso Not (oPage.Sheet Is Nothing)) AndAlso (oPage.Sheet.Id = SP.Id) Then
                                            'Found us in document
                                            PageSuperDoc = SP
                                            GetPageSuperDoc = True
                                            Exit Function
                                        End If
                                    Next
                                End If
                            Next
                        Next SDocChild
                    End With
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

    End Class
End Namespace
