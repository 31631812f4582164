Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID

Namespace SPCore
	''' <summary>
	''' EventArgs class so that we can propagate the custom search events to 
	''' the sub projects.
	''' </summary>
	Public Class Project_CustomSearchArgs
		Inherits EventArgs
		''' <summary>
		''' These are set only in the constructor and exposed read-only, so every sub project
		''' handler sees the same document, result and search name.
		''' </summary>
		Private m_superdoc As SuperDoc
		Private m_result As RID
		Private m_searchname As String
		''' <summary>
		''' No argument is checked, and Nothing is stored as given.
		''' </summary>
		Public Sub New(ByVal superdoc As SuperDoc, ByVal result As RID, ByVal SearchName As String)
			Me.m_superdoc = superdoc
			Me.m_result = result
			Me.m_searchname = SearchName
		End Sub

		Public ReadOnly Property SuperDoc() As SuperDoc
			Get
				Return Me.m_superdoc
			End Get
		End Property
		Public ReadOnly Property Result() As RID
			Get
				Return Me.m_result
			End Get
		End Property
		Public ReadOnly Property SearchName() As String
			Get
				Return Me.m_searchname
			End Get
		End Property
	End Class
End Namespace
