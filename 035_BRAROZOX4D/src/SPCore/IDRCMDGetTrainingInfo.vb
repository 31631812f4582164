' Lists which fields of the current document already have training, as an XML reply. The command
' reads the required CREDITORID, writes it into the main-entity field of the result, and resets
' the training context for that field and for the document. It then asks the training context
' about each field region and about the cells of the first row of each table region. Each trained
' field's name is mapped to its search pattern, and the mapping is returned as
' TRAINED_FIELDS_LIST.
Imports System.Collections.Generic
Imports System.Xml

Imports Zendelor.AddIn.DRID

Namespace SPCore
Friend Class IDRCMDGetTrainingInfo : Inherits IDRCommand

    Public Sub New()

    End Sub

    Protected Overrides Function ProcessCommand(ByVal xmlCommandParams As XmlDocument, ByVal sdDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, _
                                                ByVal gSPCore As SPCore, ByVal tableName As String, mainEntityIdAcceptLeadingZeros As Boolean, _
                                                ByVal DactylogramMsgTrained As String, ByVal DactylogramMsgSGTrained As String, _
                                                ByVal DactylogramMsgMainEntityIdInvalid As String, ByVal DactylogramMsgNotUseful As String, _
                                                ByVal DactylogramMsgSG_NoBBox As String) As String
        Try
            Dim creditorId As String

            ' With canBeEmpty False, a missing or empty CREDITORID raises an invalid-parameters
            ' error, which becomes error code -1 in the reply.
            creditorId = GetCommandParamString(xmlCommandParams, "CREDITORID", False, "")

            ' Set MainEntityID field
            Dim creditorIdOutputField As Zendelor.AddIn.DRID.Field = GetResultField(Result, SPCore.FieldMapping.MainEntityId)
            creditorIdOutputField.Value.Text = creditorId

            Dim dict As Dictionary(Of String, String)
            dict = New Dictionary(Of String, String)
            ' Both resets run before any IsFieldTrained call below.
            Zendelor.AddIn.DContext.Training.Reset(SPCore.FieldMapping.MainEntityId)
            Zendelor.AddIn.DContext.Training.ResetSuperDoc(sdDoc)
            For Each mapResult As Zendelor.AddIn.DRID.Region In Result.Regions

                If mapResult.RegionType = Zendelor.AddIn.DRID.ERegionType.rtField Then

                    ' The field's sheet index selects the child page to check against; a field on
                    ' sheet 2 is checked against sdDoc.Children(2).
                    Dim childSuperDoc = sdDoc.Children(mapResult.ToField.SheetIndex)
                    Dim searchRegexp As String = Zendelor.AddIn.DContext.Training.IsFieldTrained(mapResult.ToField, False, childSuperDoc)
                    ' An empty answer leaves the field out of the list. "[]" still lists the
                    ' field, but with an empty pattern.
                    If searchRegexp <> "" Then
                        If searchRegexp = "[]" Then
                            searchRegexp = ""
                        End If
                        ' The first pattern found for a name is kept. Later duplicates are
                        ' skipped, because Dictionary.Add would throw on them.
                        If dict.ContainsKey(mapResult.Name) = False Then
                            dict.Add(mapResult.Name, searchRegexp)
                        End If
                    End If
                ElseIf mapResult.RegionType = Zendelor.AddIn.DRID.ERegionType.rtTable Then
                    Dim mapResultTable As Table = mapResult.ToTable
                    ' A table whose Rows is Nothing adds nothing to the list.
                    If IsNothing(mapResultTable.Rows) = False Then
                        For Each row As Zendelor.AddIn.DRID.Row In mapResultTable.Rows
                            For Each region As Zendelor.AddIn.DRID.Region In row.Regions

                                Dim childSuperDoc = sdDoc.Children(region.ToField.SheetIndex)
                                Dim searchRegexp As String = Zendelor.AddIn.DContext.Training.IsFieldTrained(region.ToField, False, childSuperDoc)
                                If searchRegexp <> "" Then
                                    If searchRegexp = "[]" Then
                                        searchRegexp = ""
                                    End If
                                    If dict.ContainsKey(region.Name) = False Then
                                        dict.Add(region.Name, searchRegexp)
                                    End If
                                End If
                            Next
                            ' Leaving the row loop here means only the first row's cells are
                            ' checked. Each cell name appears once no matter how many rows exist.
                            Exit For
                        Next

                    End If

                End If
            Next

            Dim trainedList As IDRParamOut
            trainedList = New IDRParamOut
            ' Each entry becomes an ITEM element holding FIELDNAME and SEARCHREGEXP.
            trainedList.AddParamStringDictionary("TRAINED_FIELDS_LIST", dict, "FIELDNAME", "SEARCHREGEXP")

            Return trainedList.GetUTF8XMLString

        Catch exResult As IDRCommandException
            ' Command errors pass through unchanged so their error code is kept. Any other
            ' exception is wrapped with the General code (-2).
            Throw exResult
        Catch ex As System.Exception
            Throw New IDRCommandException(IDRCommandException.Errors.General, ex.Message)
        End Try

    End Function

End Class
End Namespace
