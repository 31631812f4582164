' Groups a parameter configuration and a language configuration, and forwards loading and saving
' of both to one CID, each under its own item name. SolutionPackageConfigs maps string keys to
' such groups.
Imports Zendelor.DCID


Namespace SPConfig
    Public Class SolutionPackageConfig
        ''' <summary>
        ''' Both parts are created up front, so they are Nothing only if a caller assigns Nothing
        ''' through a setter.
        ''' </summary>
        Private _parameter As New ParameterConfig
        Private _language As New LanguageConfig


        Public Property Parameter() As ParameterConfig
            Set(ByVal value As ParameterConfig)
                _parameter = value
            End Set
            Get
                Return _parameter
            End Get
        End Property

        Public Property Language() As LanguageConfig
            Set(ByVal value As LanguageConfig)
                _language = value
            End Set
            Get
                Return _language
            End Get
        End Property

        ''' <summary>
        ''' A Nothing cid throws. An empty item name skips that part, and in Visual Basic a Nothing
        ''' string also compares equal to "", so it skips as well. The language part is reached
        ''' through the Language property, which returns the same field.
        ''' </summary>
        Public Sub LoadFromCID(ByVal cid As Interop.CID, ByVal parameterCustomNode As String, ByVal languageCustomNode As String)
            If IsNothing(cid) Then
                Throw New Exception("Invalid cid object")
            End If

            If parameterCustomNode <> "" Then
                _parameter.LoadFromCID(cid, parameterCustomNode)
            End If

            If languageCustomNode <> "" Then
                Language.LoadFromCID(cid, languageCustomNode)
            End If

        End Sub

        ''' <summary>
        ''' Mirrors LoadFromCID with the same checks, and writes the parameter part before the
        ''' language part.
        ''' </summary>
        Public Sub SaveToCID(ByVal cid As Interop.CID, ByVal parameterCustomNode As String, ByVal languageCustomNode As String)
            If IsNothing(cid) Then
                Throw New Exception("Invalid cid object")
            End If


            If parameterCustomNode <> "" Then
                _parameter.SaveToCID(cid, parameterCustomNode)
            End If
            If languageCustomNode <> "" Then
                _language.SaveToCID(cid, languageCustomNode)
            End If

        End Sub


    End Class

    Public Class SolutionPackageConfigs
        Inherits Dictionary(Of String, SolutionPackageConfig)
    End Class


End Namespace
