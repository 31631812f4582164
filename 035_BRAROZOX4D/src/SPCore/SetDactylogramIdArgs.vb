Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID


Namespace SPCore
	''' <summary>
	''' Custom class for the 'SetDactylogramId' event. 
	''' This contains the new Id of a dactylogram, plus the location
	''' Coordinates are relative to the preprocessed document. 
	''' </summary>
	Public Class SetDactylogramIdArgs
		Inherits EventArgs

		''' <summary>
		''' Public read-only fields that are fixed at construction, so handlers cannot alter the
		''' reported id or location.
		''' </summary>
		Public ReadOnly Superdoc As SuperDoc
		Public ReadOnly Result As Zendelor.AddIn.DRID.RID
		Public ReadOnly DactylogramId As String
		Public ReadOnly Top As Integer
		Public ReadOnly Left As Integer
		Public ReadOnly Bottom As Integer
		Public ReadOnly Right As Integer
		Public ReadOnly SheetIndex As Integer

		''' <summary>
		''' The parameter order is Top, Left, Bottom, Right, so callers must match it exactly. Since
		''' all are Integers, swapped values still compile and are not checked.
		''' </summary>
		Public Sub New(ByVal oSuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal oResult As Zendelor.AddIn.DRID.RID, ByVal DactylogramId As String, ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer, ByVal SheetIndex As Integer)
			Superdoc = oSuperDoc
			Result = oResult
			Me.DactylogramId = DactylogramId
			Me.Top = Top
			Me.Left = Left
			Me.Bottom = Bottom
			Me.Right = Right
			Me.SheetIndex = SheetIndex
		End Sub
	End Class
End Namespace
