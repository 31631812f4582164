' Description:	Functions for exchanging information between newer and older DRID versions.

Namespace SPAP
''' <summary>
''' Plain-data copy of a DRID field's value, detached from the DRID object; Assign pulls from a
''' field and CopyTo pushes back, both through DSValue. Name is not touched by these methods, so it
''' stays Nothing unless set directly.
''' </summary>
Friend Class DSField
    Public Sub New()
        Me.Value = New DSValue
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first so Value exists before Assign writes into it.
    ''' </summary>
    Public Sub New(ByVal [field] As Zendelor.AddIn.DRID.Field)
        Me.New()
        Me.Assign([field])
    End Sub

    Public Sub Assign(ByVal [field] As Zendelor.AddIn.DRID.Field)
        Me.Value.Assign([field].Value)
    End Sub

    Public Sub CopyTo(ByVal [field] As Zendelor.AddIn.DRID.Field)
        Me.Value.CopyTo([field].Value)
    End Sub

    Public Sub Clear()
        Me.Value.Clear()
    End Sub

    Public Value As DSValue
    Public Name As String
End Class

''' <summary>
''' Rectangle held as four edge coordinates rather than position and size, which lets it pass
''' between DRID Rect and System.Drawing.Rectangle.
''' </summary>
Friend Class DSRect
    Public Sub New()
        Me.Left = 0
        Me.Top = 0
        Me.Right = 0
        Me.Bottom = 0
    End Sub

    Public Sub New(ByVal rect As System.Drawing.Rectangle)
        Me.Assign(rect)
    End Sub

    Public Sub New(ByVal rect As Zendelor.AddIn.DRID.Rect)
        Me.Assign(rect)
    End Sub

    Public Sub Assign(ByVal rect As Zendelor.AddIn.DRID.Rect)
        rect.GetCoordinates(Me.Left, Me.Top, Me.Right, Me.Bottom)
    End Sub

    Public Sub Assign(ByRef rect As System.Drawing.Rectangle)
        ' Right and Bottom of a Rectangle are X+Width and Y+Height, so a rectangle at (10,20) of
        ' size 30x40 is stored as Left 10, Top 20, Right 40, Bottom 60.
        Me.SetCoordinates(rect.Left, rect.Top, rect.Right, rect.Bottom)
    End Sub

    Public Sub SetCoordinates(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer)
        Me.Left = Left
        Me.Top = Top
        Me.Right = Right
        Me.Bottom = Bottom
    End Sub

    Public Function GetRectangle() As System.Drawing.Rectangle
        ' FromLTRB reverses that with width Right-Left and height Bottom-Top, so a Right smaller
        ' than Left yields a negative width.
        Return System.Drawing.Rectangle.FromLTRB(Me.Left, Me.Top, Me.Right, Me.Bottom)
    End Function

    Public Sub CopyTo(ByVal rect As Zendelor.AddIn.DRID.Rect)
        rect.SetCoordinates(Me.Left, Me.Top, Me.Right, Me.Bottom)
    End Sub

    Public Sub Clear()
        Me.Left = 0
        Me.Top = 0
        Me.Right = 0
        Me.Bottom = 0
    End Sub

    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Class

''' <summary>
''' Text, bounding box and sheet position of one value, convertible to and from both DRID Value and
''' DCore SimpleMatch.
''' </summary>
Friend Class DSValue
    Public Sub New()
        Me.SheetIndex = 0
        Me.SheetSide = 0
        Me.BoundingBox = New DSRect
    End Sub

    Public Sub New(ByVal simpleMatch As Zendelor.AddIn.DCore.SimpleMatch)
        Me.New()
        Me.Assign(simpleMatch)
    End Sub

    Public Sub New(ByVal value As Zendelor.AddIn.DRID.Value)
        Me.New()
        Me.Assign(value)
    End Sub

    Public Sub Assign(ByVal simpleMatch As Zendelor.AddIn.DCore.SimpleMatch)
        Me.Text = simpleMatch.Value
        Me.BoundingBox.Assign(simpleMatch.BoundingBox)
        Me.SheetIndex = simpleMatch.SheetIndex
        ' SimpleMatch carries no side, so it is reset to 0; CopyTo for SimpleMatch likewise drops
        ' SheetSide.
        Me.SheetSide = 0
    End Sub

    Public Sub Assign(ByVal value As Zendelor.AddIn.DRID.Value)
        Me.Text = value.Text
        Me.BoundingBox.Assign(value.BoundingBox)
        Me.SheetIndex = value.SheetIndex
        Me.SheetSide = value.SheetSide
    End Sub

    Public Sub CopyTo(ByVal value As Zendelor.AddIn.DRID.Value)
        value.Text = Me.Text
        ' The box is copied coordinate by coordinate into the target's existing box object rather
        ' than replaced.
        Me.BoundingBox.CopyTo(value.BoundingBox)
        value.SheetIndex = Me.SheetIndex
        value.SheetSide = Me.SheetSide
    End Sub

    Public Sub CopyTo(ByVal simpleMatch As Zendelor.AddIn.DCore.SimpleMatch)
        simpleMatch.Value = Me.Text
        ' SimpleMatch takes a System.Drawing.Rectangle, rebuilt here from the stored edges.
        simpleMatch.BoundingBox = Me.BoundingBox.GetRectangle
        simpleMatch.SheetIndex = Me.SheetIndex
    End Sub

    Public Sub Clear()
        ' Clear sets an empty string, whereas the parameterless constructor leaves Text as
        ' Nothing.
        Me.Text = ""
        Me.SheetIndex = 0
        Me.SheetSide = 0
        Me.BoundingBox.Clear()
    End Sub

    Public Text As String
    Public BoundingBox As DSRect
    Public SheetIndex As Integer
    Public SheetSide As Integer
End Class
End Namespace
