' Stores page fingerprints together with a text region (the "dactylogram") per creditor in a user
' parameter table, and later matches an incoming document's page fingerprints against them to
' recover a creditor ID. Training goes through Verify_AddDactylogram, which writes a table row and
' clears m_CacheLoaded. MatchIt first gathers the current pages' fingerprints with
' GetDocFingerprints, reloads the stored rows through LoadStoredFingerprints only when the cache
' is stale, and then runs MatchCurrentAndCachedDactylograms. A stored entry counts as found only
' when three gates pass in order: the fingerprint match must pass MatchIsOk, the text peeked at
' the stored region must pass CompareValue, and an optional safeguard text must also be found.
' CachedDactylograms and CachedFingerprints must stay index-aligned, and so must
' CurrentDactylograms and CurrentFingerprints.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DFingerprint
Imports Zendelor.AddIn.DRID

Namespace SPCore
''' <summary>
''' Keeps the loaded table rows, the current document's fingerprints and running match counters
''' across calls, so one instance is expected to live for a whole job.
''' </summary>
Friend Class CDeepDactylogram
    ''' <summary>
    ''' Margin added on every side of a stored region before peeking at the current page, so a text
    ''' that moved slightly is still captured; for example, a region 500,200 to 900,260 is peeked as
    ''' 400,100 to 1000,360.
    ''' </summary>
    Dim ExpandDim As Integer = 100
    Dim m_VersionString As String = "DeepDactylogram 1.1"

    ''' <summary>
    ''' Name of the user parameter table that holds one row per trained page: client, fingerprint
    ''' buffer, region, normalized text, creditor and optional safeguard text and region.
    ''' </summary>
    Dim m_DaktylogrammTable As String = "Dactylogram"
    Dim m_AllowedChars As String = " abcdefghijklmnopqrstuvwxyz1234567890"
    Dim m_ReplaceChars As String = "ö~o|ä~a|ü~u|ß~ss"
    ''' <summary>
    ''' Token separator used both when the normalized text is rebuilt in IsUsefulString and when the
    ''' stored text is split again in CompareValue, so both sides must use the same value.
    ''' </summary>
    Dim m_Delimiter As String = " "
    ''' <summary>
    ''' Minimum number of tokens a normalized text needs in IsUsefulString, unless the total-length
    ''' mode set through m_MinDactylogramLength already accepted it.
    ''' </summary>
    Dim m_MinimumTokens As Integer = 7
    ''' <summary>
    ''' Threshold for the weighted score per stored token in CompareValue (Cover1); a few long
    ''' tokens that match well can reach it alone.
    ''' </summary>
    Dim m_minStringsCover1 As Double = 1.0
    ''' <summary>
    ''' Threshold for the plain share of stored tokens that found a partner in CompareValue
    ''' (Cover2); 0.8 means four out of five tokens.
    ''' </summary>
    Dim m_minStringsCover2 As Double = 0.8
    ''' <summary>
    ''' Confidence passed to e_CAT_SearchRexp for each token comparison in the non-safeguard path of
    ''' CompareValue.
    ''' </summary>
    Dim m_maxStringCoverConfidence As Double = 0.8
    ''' <summary>
    ''' Percentage that the matched line count must exceed, against both the input and the reference
    ''' line count, in MatchIsOk.
    ''' </summary>
    Dim m_MatchedPercent As Double = 80.0
    ''' <summary>
    ''' Matched line count at or above which MatchIsOk accepts a fingerprint match without checking
    ''' percentages.
    ''' </summary>
    Dim m_MinMatchedLines As Integer = 15
    ''' <summary>
    ''' Tokens shorter than this many characters are dropped by RemoveSmallString, which also
    ''' removes the empty tokens left by repeated spaces.
    ''' </summary>
    Dim m_MinTokenLength As Integer = 2

    Dim SG_minStringsCover1 As Double = 1.2
    Dim SG_minStringsCover2 As Double = 0.9
    Dim SG_maxStringCoverConfidence As Double = 1.0

    Private App As Controller
    Private ObjFactory As ObjectFactory
    Private ContextEngine As Zendelor.AddIn.DContext.Context
    Private FingerprintMatch As FingerprintMatch
    ''' <summary>
    ''' Stored rows keyed 0,1,2,… in load order; key k must describe the same row as
    ''' CachedFingerprints(k), because the match loop reads both with the same counter.
    ''' </summary>
    Private CachedDactylograms As New Dictionary(Of Integer, CCachedDactylogram)
    ''' <summary>
    ''' Pages of the current document that carry a fingerprint, keyed 0,1,2,… in page order; the key
    ''' is looked up with the FingerprintID of a match result.
    ''' </summary>
    Private CurrentDactylograms As New Dictionary(Of Integer, CDactylogram)
    Private CachedFingerprints As Fingerprints = Nothing
    Private CurrentFingerprints As Fingerprints = Nothing
    Private Fingerprint As Fingerprint
    ''' <summary>
    ''' False means the stored rows must be reloaded before the next match; adding or deleting rows
    ''' resets it, and LoadStoredFingerprints sets it.
    ''' </summary>
    Private m_CacheLoaded As Boolean = False

    ''' <summary>
    ''' Totals summed over all MatchIt calls since the last load, used only for logging;
    ''' LoadStoredFingerprints resets them to zero.
    ''' </summary>
    Private m_MatchFirstCounter_Overall As Integer = 0
    Private m_MatchSecondCounter_Overall As Integer = 0
    Private m_MatchThirdCounter_Overall As Integer = 0

    ''' <summary>
    ''' When zero or more, IsUsefulString accepts a text by its total character count and skips
    ''' removing short tokens; at -1 only the token count rule applies.
    ''' </summary>
    Public m_MinDactylogramLength As Integer = -1

    ' ###################################################################################
    ' Property Section
    ' ###################################################################################
    Public Property AllowedChars As String
        Get
            Return m_AllowedChars
        End Get
        Set(value As String)
            m_AllowedChars = value
        End Set
    End Property

    ''' <summary>
    ''' Normalizes text for comparison: lowercases with the invariant culture and keeps only
    ''' letters, digits and whitespace, so "Nr.: 4711-A" becomes "nr 4711a"; umlauts and other
    ''' Unicode letters survive.
    ''' </summary>
    Public Function FilterString(ByVal Input As String) As String
        Dim Source As String = Input.ToLowerInvariant()

        Dim Builder As New System.Text.StringBuilder(Source.Length)

        ' Whitespace other than spaces, such as line breaks, is kept here but never split on
        ' later, so it stays inside a token.
        For Iterator As Integer = 0 To Source.Length - 1
            If [Char].IsLetterOrDigit(Source(Iterator)) Or [Char].IsWhiteSpace(Source(Iterator)) Then
                Builder.Append(Source(Iterator))
            End If
        Next

        ' Return the New String.
        Return Builder.ToString()
    End Function

    ''' <summary>
    ''' Entry point used when a job loads; unlike MatchIt it reloads unconditionally instead of
    ''' checking m_CacheLoaded.
    ''' </summary>
    Sub OnJobLoad_LoadStoredFingerprints()
        If Not BoosterActivated Then Exit Sub
        LoadStoredFingerprints()
    End Sub

    ''' <summary>
    ''' Rebuilds CachedDactylograms from the table for the current client and then rebuilds
    ''' CachedFingerprints from their buffers in the same order, so position k in both refers to the
    ''' same row.
    ''' </summary>
    Private Sub LoadStoredFingerprints()
        '==========================================================================
        'Load or Reload the User Properties into the Dictionary.
        '==========================================================================
        'Clear the Dictionary.
        CachedDactylograms.Clear()
        CachedDactylograms = New Dictionary(Of Integer, CCachedDactylogram)
        Dim Counter As Integer = 0
        m_MatchFirstCounter_Overall = 0
        m_MatchSecondCounter_Overall = 0
        m_MatchThirdCounter_Overall = 0

        ' When the table is missing nothing is read, but the cache is still marked as loaded
        ' further down, so no reload is tried until a row is added or deleted.
        If IsUserTableInstalled(m_DaktylogrammTable) Then
            Dim IndexArray() As Integer = Nothing
            IndexArray = App.Config.GetUserParameterRowList(m_DaktylogrammTable, Nothing, Nothing, 1500)
            If Not IsNothing(IndexArray) Then
                If IndexArray.Length > 0 Then
                    For Each Index As Integer In IndexArray
                        ' The column names are requested in a fixed order and read back by
                        ' position below (0 client, 1 fingerprint, 2 region, 3 text, 4 creditor, 5
                        ' safeguard text, 6 safeguard region), so both lists must change together.
                        Dim Elements As RowElements = App.Config.GetUserParameters(m_DaktylogrammTable, Index,
                            {"CLIENT_ID", "FINGERPRINT", "ROI", "FOUNDTEXT", "CRED_ID", "SAFEGUARD", "SAFEGUARDROI"})
                        ' Without a client database every row is taken; with one, only rows whose
                        ' CLIENT_ID equals the current client are kept.
                        If Not App.Config.ClientDbExists Or (App.Config.ClientDbExists And App.Config.ClientId = CInt(Elements.Item(0).Value)) Then
                            Dim CachedDactylogram As New CCachedDactylogram
                            CachedDactylogram.UserTableIndex = Index
                            CachedDactylogram.Daktylogramm = Elements.Item(1).Value
                            CachedDactylogram.ROI = Elements.Item(2).Value
                            CachedDactylogram.Text = Elements.Item(3).Value
                            CachedDactylogram.CredID = Elements.Item(4).Value
                            CachedDactylogram.SG_Text = Elements.Item(5).Value
                            CachedDactylogram.SG_ROI = Elements.Item(6).Value

                            ' Keys come from a counter that only advances for kept rows, so they
                            ' stay contiguous from 0 even when rows of other clients are skipped.
                            CachedDactylograms.Add(Counter, CachedDactylogram)
                            Counter += 1
                        End If
                    Next
                End If
            End If
        End If
        LogMessage("OnJobLoad_LoadStoredFingerprints",
                   "Found " & CachedDactylograms.Count.ToString & " stored Dactylograms")

        ' With no rows, CachedFingerprints is left untouched; the match loop is guarded by
        ' CachedDactylograms.Count, so leftover entries are never read.
        If CachedDactylograms.Count > 0 Then
            If IsNothing(CachedFingerprints) Then
                CachedFingerprints = ObjFactory.CreateFingerprintEngine.CreateFingerprintCollection
            Else
                CachedFingerprints.Clear()
            End If

            ' Appends one fingerprint per cached row in key order, which keeps
            ' CachedFingerprints(k) aligned with CachedDactylograms(k).
            For Counter = 0 To CachedDactylograms.Count - 1
                Fingerprint = CachedFingerprints.CreateAtEnd()
                Fingerprint.CreateFromBuffer(CachedDactylograms.Item(Counter).Daktylogramm)
            Next
        End If
        m_CacheLoaded = True
    End Sub

    ''' <summary>
    ''' Trains one entry: checks that the found text is usable and that any safeguard text has a
    ''' position, then writes a row for each page of the document whose index equals the field's
    ''' sheet. Returns False on any rejection; msg then receives the matching caller-supplied
    ''' template text.
    ''' </summary>
    Public Function Verify_AddDactylogram(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID,
                             ByVal CreditorID As String, ByVal RegionFoundText As Zendelor.AddIn.DRID.Field,
                             Optional ByVal RegionSafeGuard As Zendelor.AddIn.DRID.Field = Nothing,
                             Optional NotUseful As String = "",
                             Optional ByVal SG_NoBBox As String = "",
                             Optional ByVal DacTrain As String = "",
                             Optional ByVal SGDacTrain As String = "",
                             Optional ByRef msg As String = "") As Boolean

        '---------------------------------------------------------------------------
        '---------------------------------------------------------------------------
        If Not BoosterActivated Then Return False

        ' Works on a copy of the reference so that the descent to the page level below does not
        ' change what the caller passed.
        Dim SpSuperdoc As SuperDoc = Superdoc
        If IsUserTableInstalled(m_DaktylogrammTable) Then
            Dim FindText As String = ""
            Dim FindTextArray As String() = {}
            Dim SgText As String = ""
            Dim SgTextArray As String() = {}
            Dim SgRoi As String = ""

            ' An empty creditor ID is rejected before any text is checked, and msg is left
            ' unchanged.
            If CreditorID = "" Then
                Return False
            End If

            ' FindText receives the normalized, length-sorted token string; that string is what
            ' gets stored and later split again in CompareValue.
            If Not IsUsefulString(RegionFoundText.Value.Text, FindText, FindTextArray) Then
                LogMessage("Verify_AddDactylogram", "Input is not useful: " & RegionFoundText.Value.Text, True)
                ' NotUseful is treated as a format string whose placeholder {0} receives the
                ' rejected raw text.
                msg = String.Format(NotUseful, RegionFoundText.Value.Text)
                Return False
            End If

            If Not IsNothing(RegionSafeGuard) Then
                SgText = Trim(RegionSafeGuard.Value.Text)
                ' A safeguard text without a bounding box cannot be peeked at later, so training
                ' is refused; an empty safeguard text with an empty box falls through and still
                ' builds SgRoi.
                If (Len(SgText) > 0) And RegionSafeGuard.BoundingBox.IsEmpty Then
                    'no bounding box hence no safeguard string
                    LogMessage("Verify_AddDactylogram", "Safeguardtext has no boundingbox: ", True)
                    msg = SG_NoBBox
                    Return False
                Else
                    ' Regions are stored as "Left;Right;Top;Bottom", the same order used for the
                    ' found-text region below.
                    SgRoi = RegionSafeGuard.BoundingBox.Left & ";" & RegionSafeGuard.BoundingBox.Right & ";" & RegionSafeGuard.BoundingBox.Top & ";" & RegionSafeGuard.BoundingBox.Bottom
                End If
            End If

            ' Follows the first child down until the level is 1 or lower, where the children are
            ' expected to be pages; a node without children or a missing child ends training with
            ' False.
            Do While SpSuperdoc.Level > 1
                If SpSuperdoc.Children.Count = 0 Then Return False
                SpSuperdoc = SpSuperdoc.Children(0)
                If (SpSuperdoc Is Nothing) Then Return False
            Loop

            For Each Child As SuperDoc In SpSuperdoc.Children
                If (Child Is Nothing) Then Return False

                'Es werden alle Seiten, auf denen das FoundText-Feld steht, mit Fingerprint hinzugefügt. Manchmal sind es mehrere Seiten.
                If Child.Index = RegionFoundText.SheetIndex AndAlso Not IsNothing(Child.UserProperty("FFingerprint")) AndAlso Not RegionFoundText.BoundingBox.IsEmpty Then
                    ' Builds the stored region string, for example "120;480;300;340" for left 120,
                    ' right 480, top 300, bottom 340.
                    Dim FindRoi As String = RegionFoundText.BoundingBox.Left & ";" & RegionFoundText.BoundingBox.Right & ";" & RegionFoundText.BoundingBox.Top & ";" & RegionFoundText.BoundingBox.Bottom

                    ' Each row needs the page's "FFingerprint" user property; pages without it
                    ' were skipped by the condition above.
                    Dim row As New RowElements

                    row.AddNewItem("CLIENT_ID", App.Config.ClientId)
                    row.AddNewItem("FINGERPRINT", Child.UserProperty("FFingerprint"))
                    row.AddNewItem("FOUNDTEXT", FindText)
                    row.AddNewItem("CRED_ID", CreditorID)
                    row.AddNewItem("ROI", FindRoi)
                    row.AddNewItem("SAFEGUARD", SgText)
                    row.AddNewItem("SAFEGUARDROI", SgRoi)
                    row.AddNewItem("LAST_USER", GetUserName)

                    ' Writes to the table right away; the in-memory cache is only marked stale,
                    ' and the next MatchIt reloads it.
                    App.Config.AddUserParameterTableRow(m_DaktylogrammTable, row)
                    m_CacheLoaded = False

                    ' The user message tells whether a plain entry or a safeguarded entry was
                    ' trained, chosen by whether a safeguard text was given.
                    If Len(SgText) = 0 Then
                        msg = DacTrain
                        LogMessage("Verify_AddDactylogram",
                            "Added Dactylogram for " & CreditorID & " (Client " & App.Config.ClientId & ") with text '" & FindText & "' SG='" & SgText & "'")
                    Else
                        msg = SGDacTrain
                        LogMessage("Verify_AddDactylogram",
                            "Added SG_Dactylogram for " & CreditorID & " (Client " & App.Config.ClientId & ") with text '" & FindText & "' SG='" & SgText & "'")
                    End If
                End If
            Next

            ' True once the inputs pass the checks, even when no page matched the field's sheet
            ' and therefore no row was written.
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns how many rows exist for the current client, or only for the given creditor within
    ''' it; -1 means the feature is off, the table is missing, or a creditor was required but empty.
    ''' </summary>
    Public Function Verify_CountDactylograms(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID,
                                             ByVal OnlyCurrentCreditor As Boolean,
                                             ByVal CreditorID As String) As Integer
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        If Not BoosterActivated Then Return -1

        If IsUserTableInstalled(m_DaktylogrammTable) Then
            ' A creditor filter with an empty ID is refused with -1 rather than counting all rows.
            If OnlyCurrentCreditor And CreditorID = "" Then Return -1

            Dim Filter As New FilterList
            If OnlyCurrentCreditor Then
                Filter.AddNewItem("CLIENT_ID", EFilterOperator.Equal, App.Config.ClientId)
                Filter.AddNewItem("CRED_ID", EFilterOperator.Equal, CreditorID)
                ' The table is queried directly instead of using the cache, so the count includes
                ' rows added since the last load.
                Dim IndexArray() As Integer = App.Config.GetUserParameterRowList(m_DaktylogrammTable, Filter, Nothing, -1)
                If IsNothing(IndexArray) OrElse IndexArray.Length = 0 Then
                    LogMessage("Verify_CountDactylograms",
                    "Counted 0 Dactylograms for " & CreditorID)
                    Return 0
                Else
                    LogMessage("Verify_CountDactylograms",
                        "Counted " & UBound(IndexArray) + 1 & " Dactylograms for " & CreditorID)
                    ' UBound + 1 is the number of returned row indices; an array of five indices
                    ' gives 5.
                    Return UBound(IndexArray) + 1
                End If
                'Alle Dactylogramme für Client
            Else
                Filter.AddNewItem("CLIENT_ID", EFilterOperator.Equal, App.Config.ClientId)
                Dim IndexArray() As Integer = App.Config.GetUserParameterRowList(m_DaktylogrammTable, Filter, Nothing, -1)
                If IsNothing(IndexArray) OrElse IndexArray.Length = 0 Then
                    LogMessage("Verify_CountDactylograms",
                        "Counted 0 Dactylograms for " & CreditorID)
                    Return 0
                Else
                    LogMessage("Verify_CountDactylograms",
                        "Counted " & UBound(IndexArray) + 1 & " Dactylograms for " & CreditorID)
                    Return UBound(IndexArray) + 1
                End If
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Deletes every row of the current client, or only those of one creditor, and returns True
    ''' only when at least one row was deleted.
    ''' </summary>
    Public Function Verify_DeleteDactylograms(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID,
                                              ByVal OnlyCurrentCreditor As Boolean,
                                              ByVal CreditorID As String) As Boolean
        '---------------------------------------------------------------------------
        '---------------------------------------------------------------------------
        If Not BoosterActivated Then Return False
        If IsUserTableInstalled(m_DaktylogrammTable) Then
            ' With a creditor filter, an empty ID returns False so it never falls back to deleting
            ' the whole client.
            If OnlyCurrentCreditor And CreditorID = "" Then Return False

            Dim Filter As New FilterList
            If OnlyCurrentCreditor Then
                Filter.AddNewItem("CLIENT_ID", EFilterOperator.Equal, App.Config.ClientId)
                Filter.AddNewItem("CRED_ID", EFilterOperator.Equal, CreditorID)
                Dim IndexArray() As Integer = App.Config.GetUserParameterRowList(m_DaktylogrammTable, Filter, Nothing, -1)
                If Not IsNothing(IndexArray) AndAlso IndexArray.Length > 0 Then
                    ' Walks the index list from last to first; if deleting a row renumbers the
                    ' rows after it, the indices still to visit remain valid.
                    For Index As Integer = UBound(IndexArray) To LBound(IndexArray) Step -1
                        App.Config.DeleteUserParameterTableRow(m_DaktylogrammTable, IndexArray(Index))
                    Next Index
                    LogMessage("Verify_DeleteDactylograms",
                        UBound(IndexArray) + 1 & " Dactylograms deleted for " & CreditorID)
                    ' Marks the cache stale so the next MatchIt stops using the deleted rows.
                    m_CacheLoaded = False
                    Return True
                End If
            Else
                Filter.AddNewItem("CLIENT_ID", EFilterOperator.Equal, App.Config.ClientId)
                Dim IndexArray() As Integer = App.Config.GetUserParameterRowList(m_DaktylogrammTable, Filter, Nothing, -1)
                If Not IsNothing(IndexArray) AndAlso IndexArray.Length > 0 Then
                    For Index As Integer = UBound(IndexArray) To LBound(IndexArray) Step -1
                        App.Config.DeleteUserParameterTableRow(m_DaktylogrammTable, IndexArray(Index))
                    Next Index
                    LogMessage("Verify_DeleteDactylograms",
                        UBound(IndexArray) + 1 & " Dactylograms deleted")
                    m_CacheLoaded = False
                    Return True
                End If
            End If
            ' Reached when the filter found no rows; nothing was deleted and the cache stays as it
            ' is.
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs a full recognition pass on a document; results are written either into the named result
    ''' regions or through SPCore.SetDactylogramId when an SPCore instance is passed.
    ''' </summary>
    Public Sub MatchIt(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, SPCore As SPCore,
                       ByVal ResultRegionName As String,
                       Optional ByVal DactylogramRegionName As String = "",
                       Optional ByVal SafeguardRegionName As String = "")
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        If Not BoosterActivated Then Exit Sub

        ' The current pages are read first; if the document has no fingerprinted page, the stored
        ' rows are not even loaded.
        If GetDocFingerprints(Superdoc, Result) Then 'Fingerprints aus Superdoc laden und dann in MatchCurrentandCacheds vergleichen
            ' Reloads only after a change or on first use; OnJobLoad_LoadStoredFingerprints can
            ' force a reload earlier.
            If Not m_CacheLoaded Then LoadStoredFingerprints() 'Gespeicherte dactylogramme aus Client laden
            MatchCurrentAndCachedDactylograms(Superdoc, Result,
                SPCore,
                ResultRegionName, DactylogramRegionName, SafeguardRegionName)
        End If
    End Sub

    ''' <summary>
    ''' Fills CurrentDactylograms and CurrentFingerprints from the pages of the given document and
    ''' returns True when at least one page carried a fingerprint.
    ''' </summary>
    Private Function GetDocFingerprints(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID) As Boolean
        Dim SpSuperdoc As SuperDoc = Superdoc
        ' The previous document's pages are discarded first, so a False result leaves
        ' CurrentDactylograms empty.
        CurrentDactylograms.Clear()

        'Seite rausnehmen
        Do While SpSuperdoc.Level > 1
            ' Same first-child descent as in Verify_AddDactylogram, so training and matching look
            ' at the same page level.
            If SpSuperdoc.Children.Count = 0 Then Return False
            SpSuperdoc = SpSuperdoc.Children(0)
            If (SpSuperdoc Is Nothing) Then Return False
        Loop

        ' add all my fingerprints
        'Kinder Seiten als fingerprint im Dictionary   
        For Each Child As SuperDoc In SpSuperdoc.Children
            ' A single missing child aborts the whole collection with False, even if earlier pages
            ' were already added.
            If (Child Is Nothing) Then Return False
            If Not IsNothing(Child.UserProperty("FFingerprint")) Then
                Dim key As New CDactylogram
                key.Daktylogramm = Child.UserProperty("FFingerprint")
                key.PageIndex = Child.Index
                ' Keys follow insertion order 0,1,2,…, while PageIndex keeps the real page index,
                ' which may skip pages without a fingerprint.
                CurrentDactylograms.Add(CurrentDactylograms.Count, key)
            End If
        Next

        'Die Fingerprintcollection kriegt auch einen punkt! in der referenz ist es daceted multipage tif in der 
        'Aktuellen ist dacfingerprintcollection drin.
        If CurrentDactylograms.Count > 0 Then
            ' The collection object is created once and then cleared on later calls.
            If IsNothing(CurrentFingerprints) Then
                CurrentFingerprints = ObjFactory.CreateFingerprintEngine.CreateFingerprintCollection
            Else
                CurrentFingerprints.Clear()
            End If

            Dim FpKey As CDactylogram
            ' Appends fingerprints in the same order the entries were added, keeping
            ' CurrentFingerprints aligned with the CurrentDactylograms keys.
            For Each FpKey In CurrentDactylograms.Values
                Fingerprint = CurrentFingerprints.CreateAtEnd()
                Fingerprint.CreateFromBuffer(FpKey.Daktylogramm)
            Next
        End If
        LogMessage("GetDocFingerprints",
                   "Found " & CurrentDactylograms.Count.ToString & " current Dactylograms")
        ' The count of fingerprinted pages decides whether MatchIt goes on to matching.
        Return (CurrentDactylograms.Count > 0)
    End Function

    ''' <summary>
    ''' Compares every stored row with every current page through three gates (fingerprint, peeked
    ''' text, optional safeguard text) and writes an output for each row that passes all of them.
    ''' Each passing row adds another alternative, so several creditors can be reported for one
    ''' document.
    ''' </summary>
    Private Sub MatchCurrentAndCachedDactylograms(ByVal Superdoc As SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, SPCore As SPCore,
                                                  ByVal ResultRegionName As String,
                                                  Optional ByVal DactylogramRegionName As String = "",
                                                  Optional ByVal SafeguardRegionName As String = "")
        '----------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------
        Dim FoundCredIDs As New Dictionary(Of Integer, String)
        Dim MatchFirstCounter As Integer = 0 'Zähler, wie oft ein Fingerprintmatch gefunden wurde
        Dim MatchSecondCounter As Integer = 0 'Zähler, wie oft ein richtiges "funden" identifiziert wurde
        Dim MatchThirdCounter As Integer = 0 'Zähler, wie oft ein richtiges "funden" über SafeGuardtext gefunden wurde
        If DeveloperMode Then LogMessage("MatchCurrentAndCachedDactylograms", "Start with Ca=" & CachedDactylograms.Count.ToString & " Cu" & CurrentDactylograms.Count.ToString)

        ' Both sides must be non-empty; CachedFingerprints is only read inside this guard.
        If CachedDactylograms.Count > 0 And CurrentDactylograms.Count > 0 Then
            For CacheCounter As Integer = 0 To CachedFingerprints.Count - 1 'Aus dem Client geladene Fingerprints, vorher aus Superdoc geladene
                ' A fresh engine is created and initialized for each stored row, and the current
                ' collection is set again before matching.
                FingerprintMatch = ObjFactory.CreateFingerprintEngine
                FingerprintMatch.Initialize(App)
                FingerprintMatch.SetFingerprintCollection(CurrentFingerprints)
                ' Matches one stored page against all current pages; each result's FingerprintID
                ' is later used as a key into CurrentDactylograms, which relies on it lining up
                ' with the keys assigned in GetDocFingerprints.
                Dim FingerprintMatchResults As FingerprintMatchResults = FingerprintMatch.MatchInCollectionExpert(CachedFingerprints(CacheCounter), CurrentFingerprints) 'Match Cached Page mit Aktuellen Seiten

                For i As Integer = 0 To FingerprintMatchResults.Count - 1 'Index für aktuelle Seiten
                    If DeveloperMode Then LogMessage("MatchCurrentAndCachedDactylograms",
                                                "Now Ca=" & CacheCounter.ToString & " Cu" & i.ToString)

                    Dim FingerprintMatchResult As FingerprintMatchResult = FingerprintMatchResults.Item(i)
                    LogMessage("MatchCurrentAndCachedDactylograms",
                        "Match Ca=" & CacheCounter.ToString & " Cu=" & i.ToString &
                        " with " & FingerprintMatchResult.MatchedTextLineCount.ToString &
                        " Inp " & FingerprintMatchResult.InputTextLineCount.ToString &
                        " Ref " & FingerprintMatchResult.ReferenceTextLineCount.ToString &
                        " Conf " & FingerprintMatchResult.MatchConfidence.ToString &
                        " ID= " & FingerprintMatchResult.FingerprintID.ToString) 'to log all matches

                    ' First gate: the fingerprint match must be strong enough by line counts;
                    ' weaker results are only logged.
                    If MatchIsOk(FingerprintMatchResult) Then 'Siehe Funktion. Falls matchresult ok
                        MatchFirstCounter += 1
                        LogMessage("MatchCurrentAndCachedDactylograms",
                            "Found part match Ca " & CacheCounter.ToString & " Cu " & i.ToString)
                        ' Key k in CachedDactylograms matches CacheCounter because both were built
                        ' in load order.
                        Dim CurrentDactylogram As CDactylogram = CurrentDactylograms.Item(FingerprintMatchResult.FingerprintID)
                        Dim CachedDactylogram As CCachedDactylogram = CachedDactylograms.Item(CacheCounter)
                        Dim IsOk As Boolean = True
                        ' For a level 1 document the page index is checked against the children,
                        ' and pages whose kind is dkException are skipped; the "No result" log
                        ' further down belongs to this rejection.
                        If Superdoc.Level = 1 Then
                            If CurrentDactylogram.PageIndex >= Superdoc.Children.Count Then
                                IsOk = False
                            ElseIf Superdoc.Children(CurrentDactylogram.PageIndex).Kind = EDocKind.dkException Then
                                IsOk = False
                            End If
                        End If

                        If IsOk Then
                            ' Peeks text from the current page inside the stored region widened by
                            ' ExpandDim; the stored region's coordinates come from
                            ' CachedDactylogram.x1 to y2.
                            Dim pField As Field = BoosterPeekFields(App, ContextEngine, ObjFactory,
                                                                    Superdoc, CurrentDactylogram.PageIndex, Zendelor.AddIn.DCID.ERegionType.rtLocal,
                                                                    CachedDactylogram.x1 - ExpandDim,
                                                                    CachedDactylogram.y1 - ExpandDim,
                                                                    CachedDactylogram.x2 + ExpandDim,
                                                                    CachedDactylogram.y2 + ExpandDim,
                                                                    " ", False, False, Nothing)

                            If Not IsNothing(pField) Then 'Aktuelles Dactylogram an der Stelle, an der die cached Dactylogram wäre (gleiche Bounding Box)
                                Dim peekedRegion As New CDic3Item
                                peekedRegion.AssignFrom(pField.Value)

                                ' Second gate: the peeked text must cover the stored normalized
                                ' text well enough; the copy in peekedRegion was taken before, and
                                ' this comparison leaves the field unchanged.
                                If CompareValue(pField, CachedDactylogram.Text, False) = True Then 'Wenn Wert gleich den Wert vom Dactylogramm -> Match ausgeben
                                    LogMessage("MatchCurrentAndCachedDactylograms",
                                        "Found complete match Ca " & CacheCounter.ToString & " Cu " & i.ToString &
                                        ", returning " & CachedDactylogram.CredID)
                                    MatchSecondCounter += 1

                                    ' Rows trained without a safeguard text are accepted after the
                                    ' second gate; the third counter is raised here too, so it
                                    ' counts every accepted output and not only safeguarded ones.
                                    If Len(CachedDactylogram.SG_Text) = 0 Then
                                        MatchThirdCounter += 1
                                        ' Without SPCore, a new alternative is added to the result
                                        ' region, taking the peeked position and replacing its
                                        ' text with the creditor ID.
                                        If SPCore Is Nothing Then
                                            If Result.Regions.ItemExists(ResultRegionName) Then
                                                Dim RegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(ResultRegionName).ToField
                                                Dim value As Zendelor.AddIn.DRID.Value = RegionOut.Alternatives.Create(-1)
                                                peekedRegion.AssignTo(value)
                                                value.Text = CachedDactylogram.CredID
                                            End If
                                        Else
                                            SPCore.SetDactylogramId(Superdoc, Result,
                                                CachedDactylogram.CredID,
                                                peekedRegion.Top, peekedRegion.Left,
                                                peekedRegion.Bottom, peekedRegion.Right,
                                                peekedRegion.Sheet)
                                        End If
                                        ' The optional dactylogram region receives the peeked text
                                        ' and position as its own alternative.
                                        If Not (DactylogramRegionName = "") And Result.Regions.ItemExists(DactylogramRegionName) Then
                                            Dim DacRegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(DactylogramRegionName).ToField
                                            Dim DacValue As Zendelor.AddIn.DRID.Value = DacRegionOut.Alternatives.Create(-1)
                                            peekedRegion.AssignTo(DacValue)
                                        End If
                                        ' The optional safeguard region gets an alternative at the
                                        ' peeked position with a single space as text, since there
                                        ' was no safeguard for this row.
                                        If Not (SafeguardRegionName = "") And Result.Regions.ItemExists(SafeguardRegionName) Then
                                            Dim SgRegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(SafeguardRegionName).ToField
                                            Dim SgValue As Zendelor.AddIn.DRID.Value = SgRegionOut.Alternatives.Create(-1)
                                            peekedRegion.AssignTo(SgValue)
                                            SgValue.Text = " "
                                        End If
                                    Else 'If SGText Is available and PeekedRegion Is fingerprinted with it                                          
                                        ' Third gate for safeguarded rows: peeks the stored
                                        ' safeguard region, widened by ExpandDim like the main
                                        ' region.
                                        Dim pFieldSG As Field = BoosterPeekFields(App, ContextEngine, ObjFactory,
                                                                                  Superdoc, CurrentDactylogram.PageIndex, Zendelor.AddIn.DCID.ERegionType.rtLocal,
                                                                                  CachedDactylogram.SG_x1 - ExpandDim,
                                                                                  CachedDactylogram.SG_y1 - ExpandDim,
                                                                                  CachedDactylogram.SG_x2 + ExpandDim,
                                                                                  CachedDactylogram.SG_y2 + ExpandDim,
                                                                                  " ", False, False, Nothing)
                                        If Not IsNothing(pFieldSG) Then
                                            ' With SG_Step True, CompareValue trims pFieldSG's
                                            ' text to the matched span, so the outputs below carry
                                            ' only that span.
                                            If CompareValue(pFieldSG, CachedDactylogram.SG_Text, True) Then
                                                LogMessage("MatchCurrentAndCachedDactylograms",
                                                      "Found secured complete match Ca " & CacheCounter.ToString & " Cu " & i.ToString &
                                                      ", returning " & CachedDactylogram.CredID)
                                                MatchThirdCounter += 1
                                                If SPCore Is Nothing Then
                                                    If Result.Regions.ItemExists(ResultRegionName) Then
                                                        Dim RegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(ResultRegionName).ToField
                                                        Dim value As Zendelor.AddIn.DRID.Value = RegionOut.Alternatives.Create(-1)
                                                        ' This output takes its position and content from
                                                        ' the safeguard field, unlike the unsafeguarded
                                                        ' branch, which uses the main peeked region.
                                                        value.AssignEx(pFieldSG.Value)
                                                        value.Text = CachedDactylogram.CredID
                                                    End If
                                                Else
                                                    SPCore.SetDactylogramId(Superdoc, Result,
                                                                            CachedDactylogram.CredID,
                                                                            pFieldSG.Value.BoundingBox.Top, pFieldSG.Value.BoundingBox.Left,
                                                                            pFieldSG.Value.BoundingBox.Bottom, pFieldSG.Value.BoundingBox.Right,
                                                                            pFieldSG.Value.SheetIndex)
                                                End If
                                                ' The dactylogram region still receives the main
                                                ' peeked region, not the safeguard field.
                                                If Not (DactylogramRegionName = "") And Result.Regions.ItemExists(DactylogramRegionName) Then
                                                    Dim DacRegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(DactylogramRegionName).ToField
                                                    Dim DacValue As Zendelor.AddIn.DRID.Value = DacRegionOut.Alternatives.Create(-1)
                                                    peekedRegion.AssignTo(DacValue)
                                                End If
                                                If Not (SafeguardRegionName = "") And Result.Regions.ItemExists(SafeguardRegionName) Then
                                                    Dim SgRegionOut As Zendelor.AddIn.DRID.Field = Result.Regions.Item(SafeguardRegionName).ToField
                                                    Dim SgValue As Zendelor.AddIn.DRID.Value = SgRegionOut.Alternatives.Create(-1)
                                                    ' The safeguard region receives the trimmed
                                                    ' safeguard text with its position.
                                                    SgValue.AssignEx(pFieldSG.Value)
                                                End If
                                            Else
                                                LogMessage("MatchCurrentAndCachedDactylograms",
                                                    "Safeguard rejects match Ca " & CacheCounter.ToString & " Cu " & i.ToString &
                                                    " with " & CachedDactylogram.CredID)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Logged when the page check above rejected the fingerprint match.
                            LogMessage("MatchCurrentAndCachedDactylograms", "No result")
                        End If
                    End If
                Next
            Next
        End If

        LogMessage("MatchCurrentAndCachedDactylograms",
            "Done with First=" & MatchFirstCounter.ToString &
            " Second= " & MatchSecondCounter.ToString)

        ' The totals only add to logging; any exception here is caught and ignored, so outputs
        ' already written stay in place.
        Try
            m_MatchFirstCounter_Overall += MatchFirstCounter
            m_MatchSecondCounter_Overall += MatchSecondCounter
            m_MatchThirdCounter_Overall += MatchThirdCounter
            LogMessage("MatchCurrentAndCachedDactylograms",
                "Overall First=" & m_MatchFirstCounter_Overall.ToString &
                " Second= " & m_MatchSecondCounter_Overall.ToString &
                " Third(SG)= " & m_MatchThirdCounter_Overall.ToString)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Accepts a fingerprint match when at least m_MinMatchedLines lines matched, or when the
    ''' matched lines exceed m_MatchedPercent of both the input and the reference line counts.
    ''' </summary>
    Private Function MatchIsOk(ByVal FingerprintMatchResult As FingerprintMatchResult) As Boolean
        '---------------------------------------------------------------------------------------------------------------------------
        'Diese funktion gibt True zurück, wenn der MatchResult bestimmte Kriterien erfüllt sodass ein Dactylogramm als gefunden gilt
        '---------------------------------------------------------------------------------------------------------------------------
        If FingerprintMatchResult.MatchedTextLineCount >= m_MinMatchedLines Then
            Return True
        Else
            ' Both counts must be positive before dividing; a match with zero lines on either side
            ' is rejected unless it met the absolute line count.
            If (FingerprintMatchResult.InputTextLineCount > 0) And (FingerprintMatchResult.ReferenceTextLineCount > 0) Then
                ' Both ratios must be strictly greater than the limit: with 12 matched, 14 input
                ' and 15 reference lines, 85.7 passes but exactly 80.0 fails, so the match is
                ' rejected.
                If (FingerprintMatchResult.MatchedTextLineCount * 100) / FingerprintMatchResult.InputTextLineCount > _
                    m_MatchedPercent And
                    (FingerprintMatchResult.MatchedTextLineCount * 100) / FingerprintMatchResult.ReferenceTextLineCount > _
                    m_MatchedPercent Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Two modes: without SG_Step, token overlap between the peeked text and the stored normalized
    ''' text is scored; with SG_Step, the stored safeguard text is searched inside the peeked text
    ''' and the field's text is cut down to the hit.
    ''' </summary>
    Private Function CompareValue(ByVal peekedRegion As Field, ByVal CompareString As String, ByVal SG_Step As Boolean) As Boolean
        ' Ermittelt die Uebereinstimmungen zweier Zeichenketten
        ' - peekedRegion FieldObject aus der peekedRegion muss nur die Position geholt werden dict['peekedRegionTOP'].Top 
        ' - CompareString ist der Text der mit der peekedRegion verglichen werden soll
        ' => return true oder false
        Dim RegStr As String = ""
        Dim RegStrArray As String() = {}
        If Not SG_Step Then
            ' The peeked text goes through the same normalization used in training; if it is not
            ' usable, the comparison fails at once.
            If IsUsefulString(peekedRegion.Value.Text, RegStr, RegStrArray) Then
                Dim StrArray As String()
                ' The stored text is split as stored, already normalized and sorted by length when
                ' it was trained.
                StrArray = Split(CompareString, m_Delimiter)
                ' Removes short tokens again, because IsUsefulString skips that step when
                ' m_MinDactylogramLength is set.
                RemoveSmallString(RegStrArray, m_MinTokenLength)

                quicksort(RegStrArray, 0, UBound(RegStrArray))
                ' The score is measured per stored token, so the stored text's token count is the
                ' denominator for both cover rates.
                Dim FieldCount As Double = UBound(StrArray) + 1
                Dim MatchCount90 As Double = 0
                Dim MatchCount As Integer = 0
                Dim CharCount As Double = 0

                ' Each match scores a weight times 0.2 times the average token length; for two
                ' 8-character tokens with equal length the weight is 1.9, giving 1.9 × 0.2 × 8 =
                ' 3.04.
                Dim NormFieldValue As Double = CDbl(0.2)
                ' Tokens longer than 7 characters count as long and get the higher weights 1.9,
                ' 1.5 or 1.3; shorter ones get 1.2 or 1.0.
                Dim MinToken As Integer = 7
                For i As Integer = 0 To UBound(StrArray)
                    CharCount = CharCount + Len(StrArray(i))
                    For j As Integer = 0 To UBound(RegStrArray)
                        If Len(StrArray(i)) > 0 And Len(RegStrArray(j)) > 0 Then
                            Dim LogMsg As String = ""
                            Dim resArray() As Integer = {}
                            ' A logged error counts as no match; otherwise a first result element
                            ' of 1 or 2 scores with the length-difference weights, and any other
                            ' result scores only when both tokens are long.
                            If e_CAT_SearchRexp(App, StrArray(i), RegStrArray(j), resArray, m_maxStringCoverConfidence, False, LogMsg) Then
                                If Not LogMsg = "" Then
                                    log_error("CompareValue", "Error calling CAT_MatchRegExp: " & LogMsg)
                                ElseIf resArray(0) = 1 Or resArray(0) = 2 Then
                                    ' Within the long case, a length difference under 2 gives
                                    ' weight 1.9 and a larger one 1.3; among short tokens the same
                                    ' rule gives 1.2 or 1.0.
                                    If Len(StrArray(i)) > MinToken And
                                        Len(RegStrArray(j)) > MinToken Then
                                        If Math.Abs(Len(StrArray(i)) - Len(RegStrArray(j))) < 2 Then
                                            MatchCount90 = MatchCount90 + 1.9 * NormFieldValue * ((Len(StrArray(i)) + Len(RegStrArray(j))) / 2)
                                        Else
                                            MatchCount90 = MatchCount90 + 1.3 * NormFieldValue * ((Len(StrArray(i)) + Len(RegStrArray(j))) / 2)
                                        End If
                                    Else
                                        If Math.Abs(Len(StrArray(i)) - Len(RegStrArray(j))) < 2 Then
                                            MatchCount90 = MatchCount90 + 1.2 * NormFieldValue * ((Len(StrArray(i)) + Len(RegStrArray(j))) / 2)
                                        Else
                                            MatchCount90 = MatchCount90 + NormFieldValue * ((Len(StrArray(i)) + Len(RegStrArray(j))) / 2)
                                        End If
                                    End If
                                    ' Blanking both tokens pairs each token at most once; the
                                    ' length check above then skips them in later passes.
                                    StrArray(i) = ""
                                    RegStrArray(j) = ""

                                    MatchCount = MatchCount + 1

                                ElseIf Len(StrArray(i)) > MinToken And
                                    Len(RegStrArray(j)) > MinToken Then
                                    ' A long-token pair that the search accepted without result 1
                                    ' or 2 still scores, at weight 1.5.
                                    MatchCount90 = MatchCount90 + 1.5 * NormFieldValue * ((Len(StrArray(i)) + Len(RegStrArray(j))) / 2)
                                    StrArray(i) = ""
                                    RegStrArray(j) = ""

                                    MatchCount = MatchCount + 1
                                End If
                            End If
                        End If
                    Next j
                Next i

                ' Example: three stored tokens with one 8-character exact pair give Cover1 = 3.04
                ' / 3 ≈ 1.01 and Cover2 = 1 / 3 ≈ 0.33.
                Dim Cover1 = MatchCount90 / FieldCount
                Dim Cover2 = MatchCount / FieldCount
                LogMessage("CompareValue",
                    " Count " & FieldCount.ToString & " -> Cover rate is (" &
                   MatchCount90.ToString("0.00") & ") " & Cover1.ToString("0.00") & " >= " & m_minStringsCover1.ToString("0.00") &
                   " -- (" & MatchCount.ToString("0.00") & ") " & Cover2.ToString("0.00") & " >= " & m_minStringsCover2.ToString("0.00"))

                ' Either rate alone is enough; in the example above Cover1 reaches 1.0, so the
                ' text is accepted even though only one of three tokens matched.
                If Cover2 >= m_minStringsCover2 Or Cover1 >= m_minStringsCover1 Then
                    Return True
                End If
            End If
        Else 'Braucht es in einem PeekedRegion Fingerprintmatch auf das SG dann: P
            Dim LogMsg As String = ""
            Dim resArray() As Integer = {}

            ' The safeguard text is lowercased and searched with confidence
            ' SG_maxStringCoverConfidence; the hit must start before the end of the peeked text
            ' and span at least one character.
            If e_CAT_SearchRexp(App, LCase(CompareString), peekedRegion.Value.Text, resArray, SG_maxStringCoverConfidence, False, LogMsg) AndAlso
                (Len(peekedRegion.Value.Text) > resArray(0) And resArray(1) - resArray(0) + 1 > 0) Then
                ' Mid uses 1-based positions, so the peeked text becomes the characters from
                ' resArray(0) through resArray(1) inclusive; start 3 and end 8 keep 6 characters.
                peekedRegion.Value.Text = Mid(peekedRegion.Value.Text, resArray(0), resArray(1) - resArray(0) + 1)
                LogMessage("CompareValue",
                    " Found match at " & resArray(0).ToString & "/" & resArray(1).ToString & " -> " & peekedRegion.Value.Text)
                Return True 'Die gefundenen Muster müssen mit der Länge des Fingerprinttests in Einklang stehen - meist 6 Zeichen weniger als der gesamte Text auf dem Dactylogramm
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks whether a user parameter table with the given name exists, ignoring case.
    ''' </summary>
    Public Function IsUserTableInstalled(ByVal sTableName As String) As Boolean
        '-------------------------------------------------------------------------
        'Überprüft ob Daktylogramm Usertable installed ist
        '-------------------------------------------------------------------------
        Dim IsInstalled As Boolean = False
        Dim ListOfUserTables() As String = App.Config.GetUserParameterTableList()
        ' An empty table list has UBound -1 and falls straight through to False.
        If UBound(ListOfUserTables) >= 0 Then
            For Each Table As String In ListOfUserTables
                If UCase(Table) = UCase(sTableName) Then
                    Return True
                End If
            Next 'get all userparameter tablenames
        End If
        Return False
    End Function

    ''' <summary>
    ''' Normalizes text into length-sorted tokens and decides whether it has enough content to serve
    ''' as a dactylogram; Output and OutputArray receive the rebuilt text and tokens.
    ''' </summary>
    Private Function IsUsefulString(ByVal Input As String, ByRef Output As String, ByRef OutputArray As String()) As Boolean
        'Output und OutputArray sind ByRef weil refills gemacht werden
        '------------------------------------------------------------------------
        Output = FilterString(Input)
        ' Repeated spaces give empty tokens; they are only removed on the short-token path below.
        OutputArray = Split(Output, m_Delimiter)
        ' Sorts tokens longest first, so the rebuilt text has a fixed order by length.
        quicksort(OutputArray, 0, UBound(OutputArray))

        Dim Length As Integer
        Dim Counter As Integer
        Dim Ok As Boolean = False

        ' Total-length mode: the tokens' lengths are summed, and a sum reaching the minimum
        ' accepts the text even with fewer than m_MinimumTokens tokens.
        If m_MinDactylogramLength > -1 Then
            Length = 0
            For Each Element As String In OutputArray
                Length += Element.Length
            Next
            If Length >= m_MinDactylogramLength Then Ok = True

        Else
            ' Token-count mode: "rechnung nr 4711 an firma x gmbh strasse 5" loses "x" and "5" and
            ' keeps seven tokens, which reaches m_MinimumTokens.
            RemoveSmallString(OutputArray, m_MinTokenLength)
        End If

        ' In total-length mode a text that fails the length test can still pass here by token
        ' count, with empty tokens included.
        If Ok OrElse UBound(OutputArray) + 1 >= m_MinimumTokens Then
            Output = ""
            ' Rebuilds the text as the sorted tokens joined by single spaces, for example
            ' "rechnung strasse firma 4711 gmbh nr an"; equal-length tokens can appear in either
            ' order.
            For Counter = LBound(OutputArray) To UBound(OutputArray)
                Output = Output & " " & OutputArray(Counter)
            Next
            Output = Trim(Output)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Drops strings shorter than MinLength and compacts the rest into a new array that replaces
    ''' the caller's array.
    ''' </summary>
    Private Sub RemoveSmallString(ByRef arr As String(),
                                  ByVal MinLength As Integer)
        'MinLength und Array
        'entfernt Teilstring in strArr die kürzer sind als TokenLength

        'Anzahl der Einträge ermitteln, die nicht null sind 
        Dim anz As Integer = 0
        ' First pass blanks short entries and counts the survivors, so the new array can be sized
        ' exactly.
        For i As Integer = 0 To UBound(arr)
            If Len(arr(i)) < MinLength Then
                arr(i) = ""
            Else
                anz += 1
            End If
        Next
        ' With no survivors, anz - 1 is -1 and the result is an empty array.
        Dim newArr(anz - 1) As String
        Dim j As Integer = 0
        For i As Integer = 0 To UBound(arr)
            If Not arr(i) = "" Then
                newArr(j) = arr(i)
                j = j + 1
            End If
        Next
        ' ByRef lets the compacted array replace the caller's variable.
        arr = newArr
    End Sub

    ''' <summary>
    ''' In-place quicksort ordered by Compare, which puts longer strings first; the array reference
    ''' passed ByVal still points at the caller's array, so the caller sees the sorted result.
    ''' </summary>
    Private Sub quicksort(ByVal arr As String(), ByVal lo As Integer, ByVal hi As Integer)
        Dim i As Integer = lo
        Dim j As Integer = hi
        Dim zentrum As String
        ' The pivot is the middle element; the floating division is floored by Int, so lo 0 and hi
        ' 5 pick index 2.
        zentrum = arr(Int((lo + hi) / 2))
        ' Hoare-style partition: i stops at elements not longer than the pivot and j at elements
        ' not shorter, and the pair is swapped.
        Do While (i <= j)
            Do While Compare(arr(i), zentrum) < 0
                i += 1
            Loop
            Do While Compare(arr(j), zentrum) > 0
                j -= 1
            Loop
            If (i <= j) Then
                Exchange(arr, i, j)
                i += 1
                j -= 1
            End If
        Loop
        ' Recurses on both partitions; the order of strings with equal length is not kept.
        If (lo < j) Then quicksort(arr, lo, j)
        If (i < hi) Then quicksort(arr, i, hi)
    End Sub

    ''' <summary>
    ''' Orders strings by length only, longest first: -1 when the first is longer, 1 when shorter, 0
    ''' when equal.
    ''' </summary>
    Private Function Compare(ByVal val1 As String,
                             ByVal val2 As String) As Integer
        If (Len(val1) > Len(val2)) Then Return -1
        If (Len(val1) < Len(val2)) Then Return 1
        If (Len(val1) = Len(val2)) Then Return 0
    End Function

    ''' <summary>
    ''' Swaps two entries in place in the shared array.
    ''' </summary>
    Private Sub Exchange(ByVal Arr As String(),
                         ByVal Index1 As Integer,
                         ByVal Index2 As Integer)
        Dim Holder As String
        Holder = Arr(Index1)
        Arr(Index1) = Arr(Index2)
        Arr(Index2) = Holder
    End Sub

    ''' <summary>
    ''' Writes verbose entries only in debug mode unless LogItEveryTime is set; rejections in
    ''' Verify_AddDactylogram use that flag so they are always logged.
    ''' </summary>
    Friend Sub LogMessage(ByVal fname As String,
                          ByVal msg As String,
                Optional ByVal LogItEveryTime As Boolean = False,
                Optional ByVal LogType As ELogMsgCategory = ELogMsgCategory.logVerbose)
        If BoosterDebugModus Or LogItEveryTime Then
            App.LogMessage(ELogMsgSource.logSuperDoc, LogType, "SPCore", fname, msg, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Errors are logged at all times, with no debug check.
    ''' </summary>
    Friend Sub log_error(ByVal FunctionName As String,
                         ByVal msg As String)
        App.LogMessage(ELogMsgSource.logSuperDoc, ELogMsgCategory.logError, "SPCore", FunctionName, msg, Nothing)
    End Sub

    ''' <summary>
    ''' Only stores the host objects; the fingerprint collections are created later, when they are
    ''' first needed.
    ''' </summary>
    Public Sub New(ByVal App As Controller, ByVal ObjectFactory As ObjectFactory, ByVal ContextEngine As Zendelor.AddIn.DContext.Context)
        Me.App = App
        ObjFactory = ObjectFactory
        Me.ContextEngine = ContextEngine
    End Sub
End Class
End Namespace
