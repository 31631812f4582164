' Moves, deduplicates and copies the alternative values of recursive regions in a RID result,
' either into another recursive region or into rows of a table region. A caller first calls
' Connect, which stores the shared controller and runs Reset, and then SetResult to supply the
' result; each public transfer returns without action while no result is set. Unique transfers
' pass through a String-keyed dictionary that keeps one bounding box and sheet reference per text.
' Full transfers pass through an Integer-keyed dictionary of CDic3Item entries that keeps every
' alternative, duplicates included. Reset also sizes Dic3Array so alternatives can be gathered
' across calls with LoadAlternatives2Dic3Array and released with ClearDic or ClearDics.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports System.Collections.Generic
Imports Zendelor.AddIn.DOCText

Namespace SPAP
''' <summary>
''' this is a helper class for 4D to transfer alternatives from regions
''' 1.)from source region to unique alternatives in target region
''' 2.) from sourceregion to another region
''' </summary>

    <CLSCompliant(True)> _
    Friend Class CRegionAlternatives
        ''' <summary>
        ''' Shared, so the controller set by Connect on any instance is the one LogMessage uses on
        ''' every instance.
        ''' </summary>
        Private Shared m_App As Controller
        ''' <summary>
        ''' Shared as well: setting DebugModus on one instance turns debug logging on or off for all
        ''' instances.
        ''' </summary>
        Private Shared m_DebugMode As Boolean
        ''' <summary>
        ''' The result whose regions are read and written; while it is Nothing every public transfer
        ''' method returns at once and changes nothing.
        ''' </summary>
        Private m_Result As RID
        Private m_SuperDoc As SuperDoc
        Private m_FoundMatches As Integer
        Private m_FoundDifferentMatches As Integer
        Private MatchString As String
        'hier werden die Werte der rekursiven Region gespeichert
        Private Dic3Array() As IDictionary(Of Integer, CDic3Item)
        ''' <summary>
        ''' Highest valid index of Dic3Array, not its length; with the value 10 set by Reset there
        ''' are eleven slots, 0 through 10.
        ''' </summary>
        Private MaxArray As Integer

        ''' <summary>
        ''' Reset sets this counter back to zero.
        ''' </summary>
        Public ReadOnly Property FoundMatches As Integer
            Get
                Try
                    Return m_FoundMatches
                Catch ex As System.Exception
                    ' When the caught exception has no inner exception only its message is reused,
                    ' otherwise its stack trace is appended to the message; either way the
                    ' original becomes the InnerException of the new ApplicationException. The
                    ' same wrapping repeats in the methods below.
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Write-only; the flag is read only by LogMessage.
        ''' </summary>
        Public WriteOnly Property DebugModus As Boolean
            Set(value As Boolean)
                Try
                    m_DebugMode = value
                Catch ex As System.Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                    End If

                End Try
            End Set
        End Property
        Public ReadOnly Property FoundDifferentMatches As Integer
            Get
                Try
                    Return m_FoundDifferentMatches
                Catch ex As System.Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Connect must run before LogMessage can write anything, and because it calls Reset it
        ''' also drops any result set earlier, so SetResult has to come after it.
        ''' </summary>
        Public Sub Connect(ByVal AppObject As Controller)
            Try
                m_App = AppObject
                Reset()
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' The transfer methods read and write regions of this result until FreeResult or Reset
        ''' sets it back to Nothing.
        ''' </summary>
        Public Sub SetResult(ByVal Result As RID, ByVal Superdoc As SuperDoc)
            Try
                m_Result = Result
                m_SuperDoc = Superdoc
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' Only the result references are dropped; dictionaries already held in Dic3Array stay
        ''' until ClearDic or ClearDics releases them.
        ''' </summary>
        Public Sub FreeResult()
            Try
                m_Result = Nothing
                m_SuperDoc = Nothing
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        Public Sub Reset()
            Try
                m_FoundMatches = 0
                m_FoundDifferentMatches = 0
                MatchString = "Matched"
                ' MaxArray decides both the array size below and the upper index that ClearDic and
                ' LoadAlternatives2Dic3Array accept, so changing it here changes all three.
                MaxArray = 10
                'setzt das Dic3Array auf die größe Null 
                ReDim Dic3Array(-1)
                'setzt die größe auf maxArray 
                ReDim Preserve Dic3Array(MaxArray)
                'setzt die Dictionarys auf Null 
                For i As Integer = LBound(Dic3Array) To UBound(Dic3Array)
                    Dic3Array(i) = Nothing
                Next
                ' After Reset every transfer method returns without action until SetResult is
                ' called again.
                m_Result = Nothing
                m_SuperDoc = Nothing
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try

        End Sub
        ''' <summary>
        ''' clears all Dictionarys in the Dic3Array array
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearDics()
            Try
                ' Dic3Array stays Nothing until Reset has run, so this guard lets ClearDics be
                ' called on an instance that was never connected.
                If Not IsNothing(Dic3Array) Then
                    For i As Integer = LBound(Dic3Array) To UBound(Dic3Array)
                        ' Goes through every slot from 0 to MaxArray; empty slots are skipped
                        ' inside ClearDic.
                        ClearDic(i)
                    Next
                    ' Written only in debug mode, and only once Connect has set the shared
                    ' controller.
                    LogMessage("ClearDics", "cleared")
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' clears the Dictionary at the DicIndex position of the Dic3Array
        ''' </summary>
        ''' <param name="DicIndex"></param>
        ''' <remarks></remarks>
        Public Sub ClearDic(ByVal DicIndex As Integer)
            Try
                ' Indices above MaxArray are ignored without error; only the upper bound is
                ' checked, so a negative index reaches the array access and comes back as an
                ' ApplicationException, as does any call made before Reset has sized the array.
                If DicIndex <= MaxArray Then
                    If Not IsNothing(Dic3Array(DicIndex)) Then
                        Dim tmpDic As IDictionary(Of Integer, CDic3Item) = Dic3Array(DicIndex)
                        ' Clearing before releasing the slot also empties the dictionary for any
                        ' other holder of the same reference, such as one returned by GetDic3.
                        tmpDic.Clear()
                        Dic3Array(DicIndex) = Nothing
                    End If
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' this method moves the alternatives in the region into a Dictionary and removes duplicats
        ''' than it replaces the alternatives and add them to the alternativs of the region again
        ''' </summary>
        ''' <param name="RegionName">the region to search for alternatives</param>
        ''' <remarks></remarks>
        Public Sub MakeAlternativesUnique(ByVal RegionName As String, ByVal bFillRegionIfSingle As Boolean, ByVal bChooseLast As Boolean)
            Try
                If IsNothing(m_Result) Then Exit Sub
                ' A new dictionary per call, so no deduplication state carries over between calls.
                Dim tmpDic As IDictionary(Of String, Integer()) = New Dictionary(Of String, Integer())
                ' True clears the region's alternatives after they are read, which is needed
                ' because the unique set is written back into the same region; otherwise the
                ' originals would remain beside the copies. Example: alternatives A, B, A become
                ' A, B, and with bChooseLast the A keeps the box of its later occurrence.
                Alternatives2Dic(RegionName, tmpDic, True, bChooseLast)
                Dic2Alternatives(RegionName, tmpDic, bFillRegionIfSingle)
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' this methods transfers the source region alternatives into a Dictionary
        ''' then it sets the target region alternatives and add the Dictionary values
        ''' so this methods is called to join alternatives
        ''' </summary>
        ''' <param name="SourceRegionName">the name of the source region</param>
        ''' <param name="TargetRegionName">the name of the target region</param>
        ''' <remarks></remarks>
        Public Sub TransferAlternativesAndMakeUnique(ByVal SourceRegionName As String, ByVal TargetRegionName As String, ByVal bFillRegionIfSingle As Boolean, ByVal bChooseLast As Boolean, Optional ByVal ClearSourceRegion As Boolean = True)
            Try
                If IsNothing(m_Result) Then Exit Sub
                Dim tmpDic As IDictionary(Of String, Integer()) = New Dictionary(Of String, Integer())
                ' With the default ClearSourceRegion True the source is emptied. The target's own
                ' alternatives are not removed, so uniqueness holds only among the transferred
                ' texts and a text already in the target can end up there twice.
                Alternatives2Dic(SourceRegionName, tmpDic, ClearSourceRegion, bChooseLast)
                Dic2Alternatives(TargetRegionName, tmpDic, bFillRegionIfSingle)
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' this methods transfers the source region alternatives into a Dictionary
        ''' then it sets the target region alternatives and add the Dictionary values
        ''' so this methods is called to join alternatives
        ''' </summary>
        ''' <param name="SourceRegionName">the name of the source region</param>
        ''' <param name="TargetRegionName">the name of the target region</param>
        ''' <remarks></remarks>
        Public Sub TransferAlternatives(ByVal SourceRegionName As String, ByVal TargetRegionName As String, ByVal bFillRegionIfSingle As Boolean, ByVal bChooseLast As Boolean, Optional ByVal ClearSourceRegion As Boolean = False)
            Try
                If IsNothing(m_Result) Then Exit Sub
                ' Integer keys keep every alternative, so equal texts are all transferred, unlike
                ' the String-keyed path used above.
                Dim tmpDic3 As IDictionary(Of Integer, CDic3Item) = New Dictionary(Of Integer, CDic3Item)
                AllAlternatives2Dic3(SourceRegionName, tmpDic3, ClearSourceRegion)
                ' bOnlyMatched is False here, so every collected entry is written whatever its
                ' IsMatched flag holds.
                Dic32Alternatives(TargetRegionName, tmpDic3, bFillRegionIfSingle, False)
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' writes the unique alternatives of the SourceRegionName into rows of the TargetTableName
        ''' </summary>
        ''' <param name="SourceRegionName"></param>
        ''' <param name="TargetTableName"></param>
        ''' <param name="TargetTableColumne"></param>
        ''' <remarks></remarks>
        Public Sub RegionsAlternativesUnique2Table(ByVal SourceRegionName As String, ByVal TargetTableName As String, ByVal TargetTableColumne As String, Optional ByVal ClearSourceRegion As Boolean = True)
            Try
                If IsNothing(m_Result) Then Exit Sub
                Dim tmpDic As IDictionary(Of String, Integer()) = New Dictionary(Of String, Integer())
                ' False for bChooseLast keeps the box of the first occurrence of each text for the
                ' row written to the table.
                Alternatives2Dic(SourceRegionName, tmpDic, ClearSourceRegion, False)
                ' The source is read, and cleared if requested, before the table is looked up, so
                ' when the table or its column is missing the cleared values are not written
                ' anywhere.
                Dic2Table(TargetTableName, TargetTableColumne, tmpDic)

            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' it writes every alternative of the SourceRegionName into rows of the TargetTableName with the TargetTableColumne name 
        ''' you can choose to wether delete or not the alternatives of the SourceRegionName
        ''' </summary>
        ''' <param name="SourceRegionName"></param>
        ''' <param name="TargetTableName"></param>
        ''' <param name="TargetTableColumne"></param>
        ''' <remarks></remarks>
        Public Sub RegionsAlternatives2Table(ByVal SourceRegionName As String, ByVal TargetTableName As String, ByVal TargetTableColumne As String, Optional ByVal ClearSourceRegion As Boolean = True)
            Try
                If IsNothing(m_Result) Then Exit Sub
                Dim tmpDic3 As IDictionary(Of Integer, CDic3Item) = New Dictionary(Of Integer, CDic3Item)
                ' Every alternative, duplicates included, becomes one entry and later one table
                ' row.
                AllAlternatives2Dic3(SourceRegionName, tmpDic3, ClearSourceRegion)
                Dic32Table(TargetTableName, TargetTableColumne, tmpDic3)
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' this methods moves alternatives in a Dictionary
        ''' use Dic2Alternatives to move them back
        ''' </summary>
        ''' <param name="RegionName"></param>
        ''' <param name="Dictionary"></param>
        ''' <remarks></remarks>
        Private Sub Alternatives2Dic(ByVal RegionName As String, ByVal Dictionary As IDictionary(Of String, Integer()), ByVal bClearAlternatives As Boolean, ByVal bChooseLast As Boolean)
            Try
                If IsNothing(m_Result) Then Exit Sub
                ' A region name that does not exist leaves the dictionary unchanged and raises no
                ' error.
                If Not m_Result.Regions.ItemExists(RegionName) Then Exit Sub
                Dim rgn As Field = m_Result.Regions(RegionName).ToField()
                ' Only recursive regions are read; any other region type is skipped silently, and
                ' its alternatives are neither collected nor cleared.
                If CType(rgn.RegionType, ERegionType) = ERegionType.erRecursive Then
                    Dim vals As Values = rgn.Alternatives
                    If vals.Count > 0 Then
                        For Each val As Value In vals
                            ' The text is the key, compared by the default String comparer, so
                            ' uniqueness is by exact case-sensitive text: "Abc" and "ABC" stay two
                            ' entries.
                            If Not Dictionary.ContainsKey(val.Text) Then
                                Dim NewTop As Integer = val.BoundingBox.Top
                                Dim Newleft As Integer = val.BoundingBox.Left
                                Dim NewBottom As Integer = val.BoundingBox.Bottom
                                Dim NewRight As Integer = val.BoundingBox.Right
                                Dim newSheetIndex As Integer = val.SheetIndex
                                Dim newSheetSide As Integer = val.SheetSide
                                ' Layout Top, Left, Bottom, Right, SheetIndex, SheetSide; every
                                ' reader of these arrays in this class relies on this index order.
                                Dim aBb() As Integer = {NewTop, Newleft, NewBottom, NewRight, newSheetIndex, newSheetSide}
                                Dictionary.Add(val.Text, aBb)
                            Else

                                ' Without bChooseLast the repeat is dropped and the first stored
                                ' box stays.
                                If bChooseLast Then
                                    Dim aBb() As Integer = {val.BoundingBox.Top, val.BoundingBox.Left, val.BoundingBox.Bottom, val.BoundingBox.Right, val.SheetIndex, val.SheetSide}

                                    Dim dicBb() As Integer = Dictionary(val.Text)
                                    ' With bChooseLast, a repeated text replaces the stored box
                                    ' when it lies later, ordered by sheet index, then sheet
                                    ' side, then top. A repeat on sheet 2 at top 50 replaces one
                                    ' on sheet 1 at top 400, and equal positions keep the earlier
                                    ' entry. Without bChooseLast the first occurrence in
                                    ' alternative order is kept.
                                    If aBb(4) > dicBb(4) Or (aBb(4) = dicBb(4) And aBb(5) >= dicBb(5)) Then
                                        ' Within the same sheet and side only the top coordinate
                                        ' decides. Example: stored top 80 and repeat top 120
                                        ' replace the entry; a repeat further right on the same
                                        ' line, with equal top, keeps the stored box since left,
                                        ' bottom and right are not compared.
                                        If aBb(4) > dicBb(4) Or aBb(5) > dicBb(5) Or aBb(0) > dicBb(0) Then
                                            'in Dictionary eintragen (weil er weiter unten ist und den ersten matche mit unten überschreibt 
                                            Dictionary(val.Text) = aBb
                                        End If
                                    End If
                                End If

                            End If
                        Next
                        ' Clearing happens only after every alternative has been read, and only
                        ' when the region had at least one.
                        If bClearAlternatives Then
                            vals.Clear()
                        End If
                    End If
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' this methods copies all alternatives of the recursive region into the Dictionary
        ''' </summary>
        ''' <param name="RegionName"></param>
        ''' <remarks></remarks>
        Private Sub AllAlternatives2Dic3(ByVal RegionName As String, ByVal Dictionary As IDictionary(Of Integer, CDic3Item), ByVal bClearAlternatives As Boolean)
            Try
                If IsNothing(m_Result) Then Exit Sub
                If Not m_Result.Regions.ItemExists(RegionName) Then Exit Sub

                Dim thisRegion As Field = m_Result.Regions(RegionName).ToField()
                ' Keys start at Count + 1 and move up past any key already taken, so entries added
                ' by earlier calls into the same dictionary are kept. Example: keys 1 and 3
                ' present gives Count 2, start 3, taken, so the first new key is 4 and the next 5.
                Dim intNewItempos As Integer = Dictionary.Count + 1
                If CType(thisRegion.RegionType, ERegionType) = ERegionType.erRecursive Then
                    Dim theseAlternatives As Values = thisRegion.Alternatives
                    If theseAlternatives.Count > 0 Then
                        For Each alternative As Value In theseAlternatives
                            Do While Dictionary.ContainsKey(intNewItempos)
                                intNewItempos = intNewItempos + 1
                            Loop
                            'in dic3 eintragen 
                            Dim aBb() As Integer = {alternative.BoundingBox.Top, alternative.BoundingBox.Left, alternative.BoundingBox.Bottom, alternative.BoundingBox.Right, alternative.SheetIndex, alternative.SheetSide}
                            ' Nothing is deduplicated: two alternatives with equal text get two
                            ' keys.
                            Dictionary.Add(intNewItempos, New CDic3Item With {.Value = alternative.Text, .aBB = aBb})
                        Next
                        If bClearAlternatives Then
                            theseAlternatives.Clear()
                        End If
                    End If
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' es werden alle Alternatives der Region in den Dic am DictionaryIndex gegeben 
        ''' </summary>
        ''' <param name="RegionName"></param>
        ''' <param name="DictionaryIndex"></param>
        ''' <remarks></remarks>
        Public Sub LoadAlternatives2Dic3Array(ByVal RegionName As String, ByVal DictionaryIndex As Integer, ByVal bClearAlternatives As Boolean)
            Try

                If IsNothing(m_Result) Then Exit Sub
                ' Slots above MaxArray are ignored without error.
                If DictionaryIndex <= MaxArray Then
                    Dim TmpDic3 As IDictionary(Of Integer, CDic3Item) = New Dictionary(Of Integer, CDic3Item)
                    ' A slot is created on first use and reused afterwards, so repeated calls with
                    ' the same index gather the alternatives of several regions, or of one region
                    ' more than once, until ClearDic or ClearDics empties it.
                    If Dic3Array(DictionaryIndex) Is Nothing Then
                        Dic3Array(DictionaryIndex) = TmpDic3
                    Else
                        TmpDic3 = Dic3Array(DictionaryIndex)
                    End If
                    AllAlternatives2Dic3(RegionName, TmpDic3, bClearAlternatives)
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' The creation check sits outside the Try, so an index outside 0 to MaxArray, or a call
        ''' before Reset has sized the array, raises its exception unwrapped; with bIfNothingCreate
        ''' False an empty slot returns Nothing.
        ''' </summary>
        Private Function GetDic3(ByVal Dic3Index As Integer, ByVal bIfNothingCreate As Boolean) As IDictionary(Of Integer, CDic3Item)
            If Dic3Array(Dic3Index) Is Nothing And bIfNothingCreate = True Then
                Dic3Array(Dic3Index) = New Dictionary(Of Integer, CDic3Item)
            End If
            Try
                Return Dic3Array(Dic3Index)
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Function
        ''' <summary>
        ''' this method moves back the Dictionary Values into the regions alternatives
        ''' </summary>
        ''' <param name="RegionName"></param>
        ''' <param name="Dictionary"></param>
        ''' <remarks></remarks>
        Private Sub Dic2Alternatives(ByVal RegionName As String, ByVal Dictionary As IDictionary(Of String, Integer()), ByVal bFillRegionIfSingle As Boolean)
            Try
                If IsNothing(m_Result) Then Exit Sub
                If Not m_Result.Regions.ItemExists(RegionName) Then Exit Sub
                Dim thisField As Field = m_Result.Regions(RegionName).ToField()
                If CType(thisField.RegionType, ERegionType) = ERegionType.erRecursive Then
                    Dim theseAlternatives As Values = thisField.Alternatives
                    ' One new alternative is created per key; existing alternatives of the region
                    ' are kept, so unless they were cleared beforehand the new ones are added to
                    ' them.
                    For Each strKey As String In Dictionary.Keys
                        Dim aBb() As Integer = Dictionary(strKey)
                        Dim NewTop As Integer = aBb(0)
                        Dim Newleft As Integer = aBb(1)
                        Dim NewBottom As Integer = aBb(2)
                        Dim NewRight As Integer = aBb(3)
                        Dim newSheetIndex As Integer = aBb(4)
                        Dim newSheetSide As Integer = aBb(5)
                        Dim thisV As Value = theseAlternatives.Create()
                        thisV.Text = strKey
                        ' SetCoordinates takes left, top, right, bottom while the array holds top,
                        ' left, bottom, right, hence the reordered indices.
                        thisV.BoundingBox.SetCoordinates(Newleft, NewTop, NewRight, NewBottom)
                        thisV.SetSheetRef(newSheetIndex, newSheetSide)
                        If bFillRegionIfSingle = True Then
                            ' This counts dictionary entries, not the region's alternatives, so a
                            ' single transferred text fills the region's value even when the
                            ' target already held other alternatives. Example: a target with two
                            ' alternatives that receives one unique text gets its value set to
                            ' that text.
                            If Dictionary.Count = 1 Then
                                'write text ans sheet ref into region
                                thisField.Value.Assign(thisV)
                                ' The sheet reference is set on the value explicitly after Assign.
                                thisField.Value.SetSheetRef(newSheetIndex, newSheetSide)
                            End If

                        End If

                    Next

                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' writes a value and the boundingbox and sheetreference of every dic3 value of type
        ''' </summary>
        ''' <param name="RegionName"></param>
        ''' <param name="Dictionary"></param>
        ''' <remarks></remarks>
        Private Sub Dic32Alternatives(ByVal RegionName As String, ByVal Dictionary As IDictionary(Of Integer, CDic3Item), ByVal bFillRegionIfSingle As Boolean, ByVal bOnlyMatched As Boolean)
            Try
                If IsNothing(m_Result) Then Exit Sub
                If Not m_Result.Regions.ItemExists(RegionName) Then Exit Sub
                ' Keeps the last alternative created in the loop; it stays Nothing when the
                ' dictionary is empty or no entry passes the filter, and then no fill happens.
                Dim aV As Value = Nothing
                Dim thisField As Field = m_Result.Regions(RegionName).ToField()
                If CType(thisField.RegionType, ERegionType) = ERegionType.erRecursive Then
                    Dim theseAlternatives As Values = thisField.Alternatives
                    For Each lKey As Integer In Dictionary.Keys
                        Dim aBb As CDic3Item = Dictionary(lKey)
                        ' With bOnlyMatched True only entries whose IsMatched is set are written;
                        ' with False every entry is.
                        If (bOnlyMatched And aBb.IsMatched) Or Not bOnlyMatched Then
                            Dim aBB1() As Integer = aBb.aBB
                            Dim thisV As Value = theseAlternatives.Create()
                            thisV.Text = aBb.Value
                            ' Same left, top, right, bottom reordering as in Dic2Alternatives,
                            ' read from the Top, Left, Bottom, Right, SheetIndex, SheetSide
                            ' layout.
                            thisV.BoundingBox.SetCoordinates(aBB1(1), aBB1(0), aBB1(3), aBB1(2))
                            thisV.SetSheetRef(aBB1(4), aBB1(5))
                            aV = thisV
                        End If
                    Next
                    If bFillRegionIfSingle = True And Not aV Is Nothing Then
                        ' Unlike Dic2Alternatives this counts all alternatives of the region after
                        ' the additions. Example: an empty target receiving one entry is filled,
                        ' while a target that already had one alternative and receives another
                        ' ends with two and is not filled.
                        If theseAlternatives.Count = 1 Then
                            ' AssignEx is used here, and no separate SetSheetRef call follows,
                            ' unlike the fill in Dic2Alternatives.
                            thisField.Value.AssignEx(aV)
                        End If
                    End If
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' writes every value in the Dictionary into rows of the RegionTableName 
        ''' the value will be written into the RegionTableColumn
        ''' and return true if the table exists
        ''' </summary>
        ''' <param name="RegionTableName"></param>
        '''<param name="RegionTableColumnName"></param>
        ''' <param name="Dictionary"></param>
        ''' <remarks></remarks>
        Private Function Dic2Table(ByVal RegionTableName As String, ByVal RegionTableColumnName As String, ByVal Dictionary As IDictionary(Of String, Integer())) As Boolean
            ' Set True only after every key was written; each Exit Function before that returns
            ' False.
            Dim retVar As Boolean = False
            Try
                If IsNothing(m_Result) Then Exit Function
                If Not m_Result.Regions.ItemExists(RegionTableName) Then Exit Function
                Dim tableRegion As Table = m_Result.Regions(RegionTableName).ToTable()
                ' A region of another type leaves the table untouched and returns False.
                If CType(tableRegion.RegionType, ERegionType) = ERegionType.erTable Then
                    For Each strKey As String In Dictionary.Keys
                        Dim aBb As Integer() = Dictionary(strKey)
                        Dim NewTop As Integer = aBb(0)
                        Dim Newleft As Integer = aBb(1)
                        Dim NewBottom As Integer = aBb(2)
                        Dim NewRight As Integer = aBb(3)
                        Dim newSheetIndex As Integer = aBb(4)
                        Dim newSheetSide As Integer = aBb(5)

                        ' The row is created before the column check, so when the column is
                        ' missing one empty new row stays in the table, rows written for earlier
                        ' keys remain, and the function returns False.
                        Dim newRow As Row = tableRegion.Rows.Create()

                        If newRow.Regions.ItemExists(RegionTableColumnName) = False Then Exit Function 'error tableregion '{1}' does not contains a column named '{2}' 

                        Dim thisColumn As Field = newRow.Regions(RegionTableColumnName).ToField()
                        thisColumn.Value.Text = strKey
                        thisColumn.Value.BoundingBox.SetCoordinates(Newleft, NewTop, NewRight, NewBottom)
                        ' The sheet reference goes on the column field, while the text and box go
                        ' on its value.
                        thisColumn.SetSheetRef(newSheetIndex, newSheetSide)
                    Next
                    ' An empty dictionary on an existing table still returns True with no rows
                    ' added.
                    retVar = True
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try

            Return retVar
        End Function
        ''' <summary>
        ''' writes every value of the dic3 value type into rows of the RegionTableName table
        ''' the value will be written into the RegionTableColumn
        ''' and return true if the table exists
        ''' </summary>
        ''' <param name="RegionTableName"></param>
        '''<param name="RegionTableColumnName"></param>
        ''' <param name="Dictionary"></param>
        ''' <remarks></remarks>
        Private Function Dic32Table(ByVal RegionTableName As String, ByVal RegionTableColumnName As String, ByVal Dictionary As IDictionary(Of Integer, CDic3Item)) As Boolean
            Dim retVar As Boolean = False
            Try
                If IsNothing(m_Result) Then Exit Function
                If Not m_Result.Regions.ItemExists(RegionTableName) Then Exit Function
                Dim tableRegion As Table = m_Result.Regions(RegionTableName).ToTable()
                If CType(tableRegion.RegionType, ERegionType) = ERegionType.erTable Then
                    ' One row per entry in the dictionary's key enumeration, so duplicate texts
                    ' give duplicate rows and IsMatched is not consulted.
                    For Each lKey As Integer In Dictionary.Keys
                        Dim aBb As CDic3Item = Dictionary(lKey)
                        Dim NewTop As Integer = aBb.aBB(0)
                        Dim Newleft As Integer = aBb.aBB(1)
                        Dim NewBottom As Integer = aBb.aBB(2)
                        Dim NewRight As Integer = aBb.aBB(3)
                        Dim newSheetIndex As Integer = aBb.aBB(4)
                        Dim newSheetSide As Integer = aBb.aBB(5)

                        ' As in Dic2Table, a missing column leaves this empty row and the earlier
                        ' rows behind and returns False.
                        Dim newRow As Row = tableRegion.Rows.Create()

                        If newRow.Regions.ItemExists(RegionTableColumnName) = False Then Exit Function 'error tableregion '{1}' does not contains a column named '{2}' 

                        Dim thisColumn As Field = newRow.Regions(RegionTableColumnName).ToField()
                        thisColumn.Value.Text = aBb.Value
                        thisColumn.Value.BoundingBox.SetCoordinates(Newleft, NewTop, NewRight, NewBottom)
                        ' The sheet reference is set on the column field, the text and box on its
                        ' value, matching Dic2Table.
                        thisColumn.SetSheetRef(newSheetIndex, newSheetSide)
                    Next
                    ' Reached only after every entry was written; an empty dictionary on an
                    ' existing table returns True with no rows.
                    retVar = True
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If

            End Try

            Return retVar
        End Function
        ''' <summary>
        ''' Writes only in debug mode and needs Connect to have set the shared controller; entries
        ''' are tagged as add-in debug messages from "RegionAlternatives", with fname naming the
        ''' calling method as ClearDics does.
        ''' </summary>
        Public Sub LogMessage(ByVal fname As String, ByVal msg As String)
            If m_DebugMode Then
                m_App.LogMessage(ELogMsgSource.erLMSAddIn, ELogMsgCategory.erLMCDebug, "RegionAlternatives", fname, msg, Nothing)
            End If
        End Sub

    End Class
End Namespace
