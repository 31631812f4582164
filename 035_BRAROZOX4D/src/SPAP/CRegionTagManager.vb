' Keeps text tags for regions as prefixed attributes on one field found under the region's root.
' Each call climbs Parent links to the root, then picks the field named by the shared Regionname,
' so Regionname must be assigned before any get, set or clear. Setting an empty or Nothing value
' removes the tag, so an empty tag is never stored.
Namespace SPAP
''' <summary>
''' Stores one text tag per region as an attribute on a single field of the region's root. The
''' attribute key is "BRAROZO.SPAP." plus the region's full path.
''' </summary>
Friend Class CRegionTagManager

    Private Const Prefix As String = "BRAROZO.SPAP."
    ''' <summary>
    ''' Shared by all instances; whichever caller last set Regionname decides the field that every
    ''' manager uses.
    ''' </summary>
    Private Shared _regionname As String = ""

    ''' <summary>
    ''' Returns a fresh instance on each call.
    ''' </summary>
    Public Shared Function GetNewCRegionTagManager() As CRegionTagManager
        Return New CRegionTagManager
    End Function

    Public Sub New()

    End Sub

    Public Shared WriteOnly Property Regionname() As String
        Set(ByVal value As String)
            _regionname = value
        End Set
    End Property

    ''' <summary>
    ''' Climbs Parent until it is Nothing, then looks up the field named by _regionname among the
    ''' root's RID regions, so every region under the same root maps to the same field.
    ''' </summary>
    Private Function GetCorrectField(ByVal region As Zendelor.AddIn.DRID.Region) As Zendelor.AddIn.DRID.Field
        Dim CurrentRegion As Zendelor.AddIn.DRID.Region = region
        Do Until IsNothing(CurrentRegion.Parent)
            CurrentRegion = CurrentRegion.Parent
        Loop
        Return CurrentRegion.ToRID.Regions.Item(_regionname).ToField
    End Function

    ''' <summary>
    ''' Returns "" when no attribute exists, so a missing tag and an empty one read the same. For
    ''' example, if FullPath were "Header.Total", the key read is "BRAROZO.SPAP.Header.Total".
    ''' </summary>
    Public Function GetRegionTag(ByVal region As Zendelor.AddIn.DRID.Region) As String
        Dim ReturnValue As String = ""
        Dim CorrectField As Zendelor.AddIn.DRID.Field = GetCorrectField(region)
        If CorrectField.Attributes.ItemExists(Prefix & region.FullPath) Then
            ReturnValue = CorrectField.Attributes.Item(Prefix & region.FullPath)
        End If
        Return ReturnValue
    End Function

    Public Sub SetRegionTag(ByVal region As Zendelor.AddIn.DRID.Region, ByVal value As String)
        Dim CorrectField As Zendelor.AddIn.DRID.Field = GetCorrectField(region)
        If String.IsNullOrEmpty(value) Then
            If CorrectField.Attributes.ItemExists(Prefix & region.FullPath) Then
                CorrectField.Attributes.Remove(Prefix & region.FullPath)
            End If
        Else
            ' Adds the key when it is missing and overwrites it otherwise, so repeated sets never
            ' create duplicates.
            If CorrectField.Attributes.ItemExists(Prefix & region.FullPath) = False Then
                CorrectField.Attributes.Add(Prefix & region.FullPath, value)
            Else
                CorrectField.Attributes.Item(Prefix & region.FullPath) = value
            End If
        End If
    End Sub

    Public Sub SetRegionTag(ByVal region As Zendelor.AddIn.DRID.Field, ByVal value As String)
        SetRegionTag(region.ToRegion, value)
    End Sub

    Public Sub SetRegionTag(ByVal region As Zendelor.AddIn.DRID.Table, ByVal value As String)
        SetRegionTag(region.ToRegion, value)
    End Sub

    Public Sub ClearRegionTags(ByVal region As Zendelor.AddIn.DRID.Region)
        Dim CorrectField As Zendelor.AddIn.DRID.Field = GetCorrectField(region)
        ' Walks from the last index down, so removing a key does not shift the indices still to
        ' visit. It removes every prefixed key on the root's field, which means the tags of all
        ' regions under that root, not only the one passed in.
        For ndx As Integer = CorrectField.Attributes.Count - 1 To 0 Step -1
            If CorrectField.Attributes.Keys(ndx).StartsWith(Prefix) Then
                CorrectField.Attributes.Remove(CorrectField.Attributes.Keys(ndx))
            End If
        Next
    End Sub

    Public Sub ClearRegionTags(ByVal region As Zendelor.AddIn.DRID.Field)
        ClearRegionTags(region.ToRegion)
    End Sub

    Public Sub ClearRegionTags(ByVal region As Zendelor.AddIn.DRID.Table)
        ClearRegionTags(region.ToRegion)
    End Sub

End Class
End Namespace
