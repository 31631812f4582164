' Gives one lookup interface over two kinds of region collections, a scripting dictionary or a
' field dictionary, chosen by the constructor used and recorded in the type field that every
' member branches on. Only the field dictionary form serves fields and regions; the dictionary
' form answers key and value lookups only. ConvertObjects unwraps add-in wrapper objects into
' their interop objects by reading a non-public field through reflection. RegionsDictionary
' members rethrow any exception as ApplicationException with the original as inner exception,
' adding the stack trace when one was already nested.
Namespace SPAP

	Friend Class RegionsDictionary
		''' <summary>
		''' Stays -1 until a constructor runs; 0 means the scripting dictionary is in use, 1 the
		''' field dictionary.
		''' </summary>
		Private type As Integer = -1
		Private sdict As Zendelor.Scripting.Interop.Dictionary = Nothing
		Private sflist As Zendelor.AddIn.FieldDictionary = Nothing

		''' <summary>
		''' Takes Object, so the conversion to the dictionary type happens on assignment, and a
		''' failure there is rethrown as ApplicationException.
		''' </summary>
		Friend Sub New(ByVal Regions As Object)
			Try
				type = 0
				sdict = Regions
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Sub

		Friend Sub New(ByVal Fields As Zendelor.AddIn.FieldDictionary)
			Try
				type = 1
				sflist = Fields
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Sub

		' Uebernommen von Dictionary
		Friend Function ContainsKey(ByVal RegionsName As String) As Boolean
			Try
				If (type = 0) Then
					Return sdict.Exists(RegionsName)
				ElseIf (type = 1) Then
					Return sflist.ContainsKey(RegionsName)
				Else
					' Both constructors set type to 0 or 1, so this branch is reached only if that
					' rule is broken.
					modBase.ThrowException("Internal Error")
				End If
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Function

		' Uebernommen von Dictionary
		Friend Function ContainsValue(ByVal value As Object) As Boolean
			Try
				Dim element As Object

				' For the dictionary form, each item is compared with = to the value, returning on
				' the first match.
				If (type = 0) Then
					For Each element In sdict.Items
						If element = value Then
							Return True
						End If
					Next
					Return False
				ElseIf (type = 1) Then
					Return sflist.ContainsValue(value)
				Else
					modBase.ThrowException("Internal Error")
				End If
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Function

		Friend Function GetField(ByVal RegionsName As String) As Zendelor.AddIn.DRID.Field
			Try
				If (type = 0) Then
					' The dictionary form holds no fields, so it yields Nothing rather than
					' throwing.
					Return Nothing
				ElseIf (type = 1) Then
					' A name holding several fields also gives Nothing here; GetFieldArray handles
					' those.
					If sflist.GetEntryType(RegionsName) = Zendelor.AddIn.EFieldEntryType.egfeSingleField Then
						Return sflist.GetField(RegionsName)
					Else
						Return Nothing
					End If
				Else
					modBase.ThrowException("Internal Error")
					Return Nothing
				End If
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Function

		Friend Function GetFieldArray(ByVal RegionsName As String) As Zendelor.AddIn.DRID.Field()
			Try
				If (type = 0) Then
					Return Nothing
				ElseIf (type = 1) Then
					If sflist.GetEntryType(RegionsName) = Zendelor.AddIn.EFieldEntryType.egfeMultipleFields Then
						Return sflist.GetFieldArray(RegionsName)
					ElseIf sflist.GetEntryType(RegionsName) = Zendelor.AddIn.EFieldEntryType.egfeSingleField Then
						' A single field is wrapped in a one-element array, so callers get an
						' array for both entry kinds.
						Dim result(0 To 0) As Zendelor.AddIn.DRID.Field
						result(0) = sflist.GetField(RegionsName)
						Return result
					Else
						Return Nothing
					End If
				Else
					modBase.ThrowException("Internal Error")
					Return Nothing
				End If
			Catch ex As Exception
				If IsNothing(ex.InnerException) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Function

		Default Friend ReadOnly Property Item(ByVal Regionsname As String) As Zendelor.AddIn.DRID.Region
			Get
				Try
					If (type = 0) Then
						' Reading a region by name needs the field dictionary form; the handler
						' below rethrows this as ApplicationException.
						Throw New ArgumentException("Internal Error")
					ElseIf (type = 1) Then
						Return sflist.Item(Regionsname)
					Else
						modBase.ThrowException("Internal Error")
						Return Nothing
					End If
				Catch ex As Exception
					If IsNothing(ex.InnerException) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
		End Property

	End Class

	''' <summary>
	''' Each function returns Nothing for a Nothing argument, throws ApplicationException when the
	''' wrapper has no m_InternalCOMObject instance field or it holds Nothing, and otherwise casts
	''' the stored object to the interop type.
	''' </summary>
	Friend Class ConvertObjects

		Friend Shared Function GetSuperdoc(ByVal superdoc As Zendelor.AddIn.DCore.SuperDoc) As Zendelor.DCore.Interop.SuperDoc
			Dim ret As Zendelor.DCore.Interop.SuperDoc = Nothing

			If Not IsNothing(superdoc) Then
				Dim finfo As System.Reflection.FieldInfo = superdoc.GetType.GetField("m_InternalCOMObject", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
				If IsNothing(finfo) Then
					Throw New ApplicationException("could not find wrapper's internal field")
				End If
				Dim val As Object = finfo.GetValue(superdoc)
				If IsNothing(val) Then
					Throw New ApplicationException("could not access wrapper's internal field")
				End If

				' CType raises InvalidCastException if the stored object is not of the interop
				' type, and nothing here catches it.
				ret = CType(val, Zendelor.DCore.Interop.SuperDoc)
			End If

			Return ret
		End Function

		Friend Shared Function GetRID(ByVal RID As Zendelor.AddIn.DRID.RID) As Zendelor.DRID.Interop.RID
			Dim ret As Zendelor.DRID.Interop.RID = Nothing

			If Not IsNothing(RID) Then
				Dim finfo As System.Reflection.FieldInfo = RID.GetType.GetField("m_InternalCOMObject", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
				If IsNothing(finfo) Then
					Throw New ApplicationException("could not find wrapper's internal field")
				End If
				Dim val As Object = finfo.GetValue(RID)
				If IsNothing(val) Then
					Throw New ApplicationException("could not access wrapper's internal field")
				End If

				ret = CType(val, Zendelor.DRID.Interop.RID)
			End If

			Return ret
		End Function

		Friend Shared Function GetRegion(ByVal Region As Zendelor.AddIn.DRID.Region) As Zendelor.DRID.Interop.IRegion
			Dim ret As Zendelor.DRID.Interop.IRegion = Nothing

			If Not IsNothing(Region) Then
				Dim finfo As System.Reflection.FieldInfo = Region.GetType.GetField("m_InternalCOMObject", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
				If IsNothing(finfo) Then
					Throw New ApplicationException("could not find wrapper's internal field")
				End If
				Dim val As Object = finfo.GetValue(Region)
				If IsNothing(val) Then
					Throw New ApplicationException("could not access wrapper's internal field")
				End If

				ret = CType(val, Zendelor.DRID.Interop.IRegion)
			End If

			Return ret
		End Function

    End Class
End Namespace
