' Event arguments that hand a document and its result to handlers and let a handler send back a
' training id. The Friend flag m_Changed records whether TrainingId was set, so code in the
' assembly can tell the empty default from a supplied value.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore

Namespace SPCore
	Public Class GetTrainingIdArgs
		Inherits EventArgs
		Public ReadOnly Property Result() As Zendelor.AddIn.DRID.RID
			Get
				Return Me.m_Result
			End Get
		End Property
		Private m_Result As Zendelor.AddIn.DRID.RID
		Public ReadOnly Property SuperDoc() As Zendelor.AddIn.DCore.SuperDoc
			Get
				Return Me.m_Superdoc
			End Get
		End Property
		Private m_Superdoc As Zendelor.AddIn.DCore.SuperDoc
		Private m_TrainingId As String = ""
		Public Property TrainingId() As String
			Get
				Return Me.m_TrainingId
			End Get
			Set(ByVal value As String)
				Me.m_TrainingId = value
				' Any assignment raises the flag, even of an empty string or the value already
				' held.
				Me.m_Changed = True
			End Set
		End Property
		Friend m_Changed As Boolean
		Public Sub New(ByVal Superdoc As SuperDoc, ByVal Result As RID)
			Me.m_Result = Result
			Me.m_Superdoc = Superdoc
			Me.m_Changed = False
		End Sub
	End Class
End Namespace
