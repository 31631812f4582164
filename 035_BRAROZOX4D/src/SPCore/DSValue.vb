' Detached copy of a recognized value, holding its text, bounding box, sheet index and sheet side.
' It is filled from either a SimpleMatch or a Value and can be written back to either. Through
' Value all four parts round-trip; the SimpleMatch path neither reads nor writes the side.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore

Namespace SPCore
Friend Class DSValue
    Public Text As String
    Public BoundingBox As DSRect
    Public SheetIndex As Int32 = 0
    Public SheetSide As Int32 = 0

    Public Sub New()
        ' The parameterless constructor creates the box, and the other constructors chain to it
        ' through Me.New, so Assign can call BoundingBox.Assign without finding Nothing.
        BoundingBox = New DSRect()
    End Sub

    Public Sub New(ByVal simpleMatch As SimpleMatch)
        Me.New()
        Assign(simpleMatch)
    End Sub

    Public Sub New(ByVal value As Value)
        Me.New()
        Assign(value)
    End Sub

    Public Sub Assign(ByVal simpleMatch As SimpleMatch)
        Text = simpleMatch.Value
        BoundingBox.Assign(simpleMatch.BoundingBox)
        SheetIndex = simpleMatch.SheetIndex
        ' Nothing from the SimpleMatch is read for the side, so it is reset to 0 rather than
        ' keeping a value left by an earlier Assign.
        SheetSide = 0
    End Sub
    Public Sub Assign(ByVal value As Value)
        Text = value.Text
        BoundingBox.Assign(value.BoundingBox)
        SheetIndex = value.SheetIndex
        SheetSide = value.SheetSide
    End Sub

    Public Sub CopyTo(ByVal value As Value)
        value.Text = Text
        BoundingBox.CopyTo(value.BoundingBox)
        value.SheetIndex = SheetIndex
        value.SheetSide = SheetSide
    End Sub

    Public Sub CopyTo(ByVal simpleMatch As SimpleMatch)
        simpleMatch.Value = Text
        simpleMatch.BoundingBox = BoundingBox.GetRectangle()
        simpleMatch.SheetIndex = SheetIndex
    End Sub

    Public Sub Clear()
        Text = ""
        SheetIndex = 0
        SheetSide = 0
        BoundingBox.Clear()
    End Sub
End Class
End Namespace
