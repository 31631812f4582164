Imports System.Text.RegularExpressions

Namespace SPConfig
''' <summary>
''' This class is a collection of Translation objects
''' </summary>
''' <remarks></remarks>
Public Class Translations
    Inherits SPCore.KeyedCollectionEx(Of String, Translation)

    ''' <summary>
    ''' Create new translations object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'Nothing
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal value As Translation) As String
        Return (value.CountryCode)
    End Function

    Public Sub UpdateItemKey(ByVal value As Translation, ByVal key As String)
        ChangeItemKey(value, key)
    End Sub

    ''' <summary>
    ''' Returns the translation for the given language and parses the parameters
    ''' </summary>
    ''' <param name="CountryCode"></param>
    ''' <param name="parameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public Function GetString(ByVal CountryCode As String, ParamArray parameters() As Object) As String
		Return GetString(CountryCode, "", parameters)
	End Function

    ''' <summary>
    ''' Returns the translation for the given language and parses the parameters and returns the defaultvalue if the CountryCode could not be found
    ''' </summary>
    ''' <param name="CountryCode"></param>
    ''' <param name="defaultValue"></param>
    ''' <param name="parameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public Function GetString(ByVal CountryCode As String, ByVal defaultValue As String, ParamArray parameters() As Object) As String
		Dim str As String
		' A missing code falls back to defaultValue, which is then formatted and unescaped like a
		' stored text.
		If (Me.Contains(CountryCode)) Then
			str = DirectCast(Me(CountryCode), Translation).Value
		Else
			str = defaultValue
		End If
		Try
			' Formats only when a brace and parameters are present; "Page {0} of {1}" with 2 and 5
			' gives "Page 2 of 5". And evaluates both sides, so a Nothing text throws here and
			' Nothing is returned.
			If (str.Contains("{") And parameters.Length > 0) Then
				str = String.Format(str, parameters)
			End If
			' Turns escape sequences stored in the file, such as \n, into real characters, also
			' when no parameters are given.
			str = Regex.Unescape(str)
		Catch ex As Exception
            'Leave value as it is
		End Try

		' On a format or escape error the text is returned as far as it got, for example formatted
		' but not unescaped.
		Return str
	End Function
End Class
End Namespace
