' Verification helpers: two read a numeric region, either a top-level field or a cell of the
' position table, into a Double. They return 0 for absent or empty content and for the region
' currently being recalculated, and they show an error and return False when the text cannot be
' converted. A third resets a field to an empty, approved state, and the nested CustomBoosterMenu
' class turns up to ten configuration entries into menu definitions.
Imports Zendelor.AddIn.DRID

Namespace SPAP
    Partial Friend Class VerifyHandler

        ''' <summary>
        ''' Returns True unless conversion fails. A region that Result_GetRegion does not find
        ''' yields Value "" and vValue 0, so a missing field counts as zero. When oCurrentRegion is
        ''' the mapped region itself, its content is not read: vValue becomes 0 and Value keeps
        ''' whatever the caller passed in.
        ''' </summary>
        Public Function VerInt_Calculate_CheckValue(ByVal orid As RID, ByVal oCurrentRegion As Field, ByVal MappingName As String, ByRef Value As String, ByRef vValue As Double, ByVal eRegionType As Zendelor.AddIn.DCID.ERegionType) As Boolean
            Dim oRegion As Field = Nothing
            If Not gSPCore.Result_GetRegion(orid, MappingName, oRegion) Then
                Value = ""
                vValue = 0
                Return True
            End If
            If oCurrentRegion.Name <> MappingName Then
                Value = Trim(oRegion.Value.Text)
                If Value <> "" Then
                    If Not gSPCore.GetVariantFromNumRegionContent(eRegionType, Value, vValue) Then
                        ' The pattern's arguments are the invalid region's display name and the
                        ' current region's name, joined with "|".
                        ShowMessageBoxError(Utils.Config.GetErrorPattern(316, "1~R| ist ungültig! |2~R| wurde nicht neu ermittelt!", gBooster.RegionNames(MappingName, MappingName) & "|" & oCurrentRegion.Name))
                        Return False
                    End If
                Else
                    vValue = 0
                End If
            Else
                vValue = 0
            End If
            Return True
        End Function

        Private Function VerInt_Calculate_CheckValue_Row(ByVal orid As RID, ByVal oCurrentRegion As Field, ByVal MappingName As String, ByRef Value As String, ByRef vValue As Double, ByVal eRegionType As Zendelor.AddIn.DCID.ERegionType, ByVal iRow As Integer) As Boolean
            ' Unlike the field version, Value is always read from the cell at iRow of the position
            ' table, even for the current region; vValue is 0 when that cell is empty or belongs
            ' to the current region.
            Value = Trim(gSPCore.Result_GetTableCell(orid, gFieldMapping.TableOfPositionData, iRow, MappingName).Value.Text)
            If Not (Value = "") And Not (oCurrentRegion.Name = MappingName) Then
                If Not gSPCore.GetVariantFromNumRegionContent(eRegionType, Value, vValue) Then
                    Me.ShowMessageBoxError(Utils.Config.GetErrorPattern(317, "Positionszeile |1~S| enthält ungültige |2~R|. |3~R| wurde nicht neu ermittelt.", CStr(iRow) & "|" & gBooster.RegionNames(MappingName, MappingName) & "|" & gBooster.RegionNames(oCurrentRegion.Name, oCurrentRegion.Name)))
                    Return False
                End If
            Else
                vValue = 0
            End If
            Return True
        End Function

        ''' <summary>
        ''' Does nothing when the field is absent; otherwise empties it and marks it error-free and
        ''' approved, with no alternatives.
        ''' </summary>
        Private Sub ClearIField2ValidField(ByVal result As RID, ByVal FieldName As String)
            If result.Regions.ItemExists(FieldName) Then
                Dim oField As Field = result.Regions(FieldName).ToField()
                oField.Clear()
                oField.ErrorState = EError.riNoError
                oField.State = EState.riApproved
                oField.Alternatives.Clear()
            End If
        End Sub

#Region "Custom behaviors"

        Private Class CustomBoosterMenu
            Public ID As Integer
            Public MenuText As String
            Public Mode As Integer
            Public Prio As Double
            Public Instruction As String
            Public Instruction2 As String
            Public Comment As String
            Public SourceTable As String
            Public SourceRegion As String
            Public TargetTable As String
            Public TargetRegion As String

            Public Shared Function CreateCustomBoosterMenu() As Dictionary(Of Integer, CustomBoosterMenu)
                Dim neueEinträge As New Dictionary(Of Integer, CustomBoosterMenu)
                For i As Integer = 0 To 9
                    Dim sCustomMenu As String = gBooster.GetXConfigValueString("Verify_XBooster_Custom_" & i, "", "Custom XBooster Menu item " & i & ", seperator is @@@, use Menu name@@@Prio@@@Mode@@@INSTRUCTION@@@INSTRUCTION2@@@COMMENT", "1")
                    If sCustomMenu = "" Then
                        Continue For
                    End If
                    Dim xC As New CustomBoosterMenu
                    Dim MenuDetail As String() = Split(sCustomMenu, "@@@")
                    If UBound(MenuDetail) = 5 Or UBound(MenuDetail) = 9 Then
                        If UBound(MenuDetail) = 5 Or UBound(MenuDetail) = 9 Then
                            xC.MenuText = MenuDetail(0)
                            xC.Prio = CInt(MenuDetail(1))
                            xC.Mode = CInt(MenuDetail(2))
                            xC.Instruction = MenuDetail(3)
                            xC.Instruction2 = MenuDetail(4)
                            xC.Comment = MenuDetail(5)
                        End If
                        If UBound(MenuDetail) = 9 Then
                            xC.SourceTable = MenuDetail(6)
                            xC.SourceRegion = MenuDetail(7)
                            xC.TargetTable = MenuDetail(8)
                            xC.TargetRegion = MenuDetail(9)
                        Else
                            xC.SourceTable = ""
                            xC.SourceRegion = ""
                            xC.TargetTable = ""
                            xC.TargetRegion = ""
                        End If
                        neueEinträge.Add(i, xC)
                    Else
                        Throw New ApplicationException("Config:Verify_XBooster_Custom_" & i & " is incorrect " & sCustomMenu)
                    End If
                Next
                Return neueEinträge
            End Function
        End Class
#End Region

    End Class
End Namespace
