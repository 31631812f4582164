' Stores a rectangle as four edge coordinates and converts between that form,
' System.Drawing.Rectangle and the Rect type.
Imports Zendelor.AddIn.DRID

Namespace SPCore
Friend Class DSRect
    Public Left As Int32
    Public Top As Int32
    Public Right As Int32
    Public Bottom As Int32

    Public Sub New()
        Me.Left = 0
        Me.Top = 0
        Me.Right = 0
        Me.Bottom = 0
    End Sub

    Public Sub New(ByVal rect As System.Drawing.Rectangle)
        ' The fields already start at 0 and Assign overwrites all four, so this constructor needs
        ' no Clear.
        Assign(rect)
    End Sub

    Public Sub New(ByVal rect As Rect)
        Assign(rect)
    End Sub

    Public Sub Assign(ByVal rect As Rect)
        rect.GetCoordinates(Left, Top, Right, Bottom)
    End Sub

    Public Sub Assign(ByRef rect As System.Drawing.Rectangle)
        ' Rectangle.Right and Bottom are X+Width and Y+Height, and GetRectangle rebuilds with
        ' FromLTRB, so a Rectangle at (10,20) sized 30x40 is stored as 10,20,40,60 and converts
        ' back unchanged.
        SetCoordinates(rect.Left, rect.Top, rect.Right, rect.Bottom)
    End Sub

    Public Sub SetCoordinates(ByVal Left As Int32, ByVal Top As Int32, ByVal Right As Int32, ByVal Bottom As Int32)
        Me.Left = Left
        Me.Top = Top
        Me.Right = Right
        Me.Bottom = Bottom
    End Sub

    Public Function GetRectangle() As System.Drawing.Rectangle
        Return System.Drawing.Rectangle.FromLTRB(Left, Top, Right, Bottom)
    End Function

    Public Sub CopyTo(ByVal rect As Rect)
        rect.SetCoordinates(Left, Top, Right, Bottom)
    End Sub

    Public Sub Clear()
        Me.Left = 0
        Me.Top = 0
        Me.Right = 0
        Me.Bottom = 0
    End Sub
End Class
End Namespace
