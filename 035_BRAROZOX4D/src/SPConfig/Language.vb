' Holds a country code as a value object. Equals and GetHashCode depend only on that code, so two
' instances with the same code compare equal and hash alike. The copy constructor goes through
' Assign, which copies the code.
Imports Zendelor.LibDGraph2.Interop

Namespace SPConfig
	Public Class Language

		#Region "Constructors"

		Public Sub New(ByVal countryCode As String)
			_countryCode = countryCode
		End Sub

		Public Sub New(ByVal copyFromElem As Language)
			Assign(copyFromElem)
		End Sub
		#End Region

		#Region "Assign"

		Public Sub Assign(ByVal copyFromElem As Language)
			_countryCode = copyFromElem.CountryCode
		End Sub
		#End Region

		#Region "Equality"

		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			Return Equals(TryCast(obj, Language))
		End Function

		Public Overrides Function GetHashCode() As Integer
			' A missing code hashes to 0, so all instances without a code share one hash value.
			If _countryCode Is Nothing Then
				Return 0
			End If
			Return _countryCode.GetHashCode()
		End Function

		Public Overloads Function Equals(ByVal obj As Language) As Boolean
			' Because of the exact-type test, an instance of a derived type never equals a plain
			' Language, even when the codes match.
			If obj Is Nothing OrElse (Not Me.GetType().Equals(obj.GetType())) Then
				Return False
			End If

			If Not _countryCode.Equals(obj._countryCode) Then
				Return False
			End If

			Return True
		End Function
		#End Region

		#Region "Properties"

		Public Property CountryCode() As String
			Get
				Return _countryCode
			End Get
			Set
				_countryCode = Value
			End Set
		End Property
		#End Region

		#Region "Member variables"

		Private _countryCode As String
		#End Region
	End Class
End Namespace
