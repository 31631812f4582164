' Holds one booster row as thirteen plain fields: a client id, a training id, mode and priority
' numbers, two instruction texts, a comment, source and target region and table names, the last
' user and a timestamp. An instance is built either blank, with text set to empty strings and
' numbers to 0, or from a table name and row id through modBooster.App.Config.GetUserParameters.
' That call is given a list of column names, and the values it returns are read back by position.
' The properties read and write the fields directly, and GetValuesAsObject flattens every field
' except the client id into a twelve-slot array. Each constructor, accessor and method rethrows
' any exception as an ApplicationException.
Namespace SPAP
	''' <summary>
	''' CLSCompliant(True) has the compiler check that the public surface uses only CLS types;
	''' Integer and String both qualify.
	''' </summary>
	<CLSCompliant(True)> Public Class CBoostData


#Region "Variables"
		''' <summary>
		''' Client id; the one field that GetValuesAsObject leaves out.
		''' </summary>
		Private mClient As Integer
		Private mTrainingId As String
		''' <summary>
		''' mMode and mPrio are stored as numbers but exported as their decimal text.
		''' </summary>
		Private mMode As Integer
		Private mPrio As Integer
		Private mInstruc1 As String
		Private mInstruc2 As String
		Private mComment As String
		Private mSourceRegion As String
		Private mSourceTable As String
		Private mTargetRegion As String
		Private mTargetTable As String
		Private mLastUser As String
		''' <summary>
		''' Kept as the text read from the row; it is never parsed to a date, so any string is
		''' accepted.
		''' </summary>
		Private mTimeStamp As String
#End Region

#Region "Construction and destruction"
		''' <summary>
		''' Gives a blank record whose text fields hold empty strings rather than Nothing, so
		''' callers can compare or concatenate them without a null check.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Try

				' Assigning Nothing to an Integer stores its default value, so mClient, mMode and
				' mPrio all start at 0.
				mClient = Nothing
				mTrainingId = ""
				mMode = Nothing
				mPrio = Nothing
				mInstruc1 = ""
				mInstruc2 = ""
				mComment = ""
				mSourceRegion = ""
				mSourceTable = ""
				mTargetRegion = ""
				mTargetTable = ""
				mLastUser = ""
				mTimeStamp = ""

			Catch ex As Exception
				' This wrap-and-rethrow pattern recurs in every member. An exception with no inner
				' exception is rewrapped with its own message. One that already has an inner
				' exception also gets its stack trace appended to the new message. In both cases
				' the caught exception becomes the InnerException of the new one.
				If (IsNothing(ex.InnerException)) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Sub
#End Region

#Region "Properties"
		''' <summary>
		''' Like every property below, this passes straight through to its backing field with no
		''' range or format check, so 0 or any other Integer is stored as given.
		''' </summary>
		Public Property ClientId() As Integer
			Get
				Try
					Return Me.mClient
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As Integer)
				Try
					Me.mClient = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the CRED_ID column when the record is loaded from a row.
		''' </summary>
		Public Property TrainingId() As String
			Get
				Try
					Return Me.mTrainingId
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mTrainingId = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from MODE, the fourth column requested on load, yet placed second in the array
		''' that GetValuesAsObject builds.
		''' </summary>
		Public Property Mode() As Integer
			Get
				Try
					Return Me.mMode
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As Integer)
				Try
					Me.mMode = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from PRIO, the third column requested on load, yet placed third in the exported
		''' array after Mode.
		''' </summary>
		Public Property Priority() As Integer
			Get
				Try
					Return Me.mPrio
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As Integer)
				Try
					Me.mPrio = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the INSTRUCTION column on load.
		''' </summary>
		Public Property Instruction1() As String
			Get
				Try
					Return Me.mInstruc1
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mInstruc1 = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the INSTEXTRA column on load.
		''' </summary>
		Public Property Instruction2() As String
			Get
				Try
					Return Me.mInstruc2
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mInstruc2 = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		Public Property Comment() As String
			Get
				Try
					Return Me.mComment
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mComment = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the FIELD column on load; SourceTable comes from TABLEFIELD.
		''' </summary>
		Public Property SourceRegion() As String
			Get
				Try
					Return Me.mSourceRegion
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mSourceRegion = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		Public Property SourceTable() As String
			Get
				Try
					Return Me.mSourceTable
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mSourceTable = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the TTFIELD column on load; TargetTable comes from TTABLEFIELD.
		''' </summary>
		Public Property TargetRegion() As String
			Get
				Try
					Return Me.mTargetRegion
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mTargetRegion = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		Public Property TargetTable() As String
			Get
				Try
					Return Me.mTargetTable
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mTargetTable = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		Public Property LastUser() As String
			Get
				Try
					Return Me.mLastUser
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mLastUser = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property

		''' <summary>
		''' Filled from the TIMESTAMP column on load and handed out unchanged as text.
		''' </summary>
		Public Property TimeStamp() As String
			Get
				Try
					Return Me.mTimeStamp
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					Me.mTimeStamp = Value
				Catch ex As Exception
					If (IsNothing(ex.InnerException)) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Set
		End Property
#End Region

#Region "Methods"
		''' <summary>
		''' Builds a positional array for callers that consume the record by index: training id,
		''' mode, priority, the two instructions, comment, source region and table, target region
		''' and table, last user and timestamp.
		''' </summary>
		Public Function GetValuesAsObject() As Object
			Try

				' A VB array bound of 11 gives indices 0 to 11, which is twelve slots, one for
				' each field except mClient.
				Dim objValues(11) As Object

				objValues(0) = mTrainingId
				' CStr renders the numbers as text: mMode = 3 becomes "3", and a blank record
				' yields "0" for both mode and priority.
				objValues(1) = CStr(mMode)
				objValues(2) = CStr(mPrio)
				objValues(3) = mInstruc1
				objValues(4) = mInstruc2
				objValues(5) = mComment
				objValues(6) = mSourceRegion
				objValues(7) = mSourceTable
				objValues(8) = mTargetRegion
				objValues(9) = mTargetTable
				objValues(10) = mLastUser
				objValues(11) = mTimeStamp

				' The return type is Object, so callers must cast the result back to Object()
				' before they can index it.
				Return objValues
			Catch ex As Exception
				If (IsNothing(ex.InnerException)) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try
		End Function
#End Region

		''' <summary>
		''' Loads one record by table name and row id. All thirteen columns are requested in a
		''' single call, and the results are mapped onto the fields by position.
		''' </summary>
		Public Sub New(ByVal BoosterTable As String, ByVal RowID As Integer)

			Try

				' Values are read back by index, so this name list and the assignments below must
				' stay aligned; adding, removing or reordering a name shifts every index after it.
				Dim objRowElements As Zendelor.AddIn.DCore.RowElements = modBooster.App.Config.GetUserParameters(BoosterTable, RowID, New String() _
				{"CLIENT_ID", _
				 "CRED_ID", _
				 "PRIO", _
				 "MODE", _
				 "INSTRUCTION", _
				 "INSTEXTRA", _
				 "COMMENT", _
				 "FIELD", _
				 "TABLEFIELD", _
				 "TTFIELD", _
				 "TTABLEFIELD", _
				 "LAST_USER", _
				 "TIMESTAMP"})

				' When no row elements come back, no field is assigned. This constructor never
				' blanks the strings as the parameterless one does, so they stay Nothing and the
				' integers stay 0.
				If Not (IsNothing(objRowElements)) Then

					' Index 0 is CLIENT_ID. CInt or CStr converts each Value, and a value that
					' cannot be converted throws; the Catch below then rewraps it and no instance
					' reaches the caller.
					mClient = CInt(objRowElements(0).Value)
					mTrainingId = CStr(objRowElements(1).Value)
					' PRIO sits at index 2 and MODE at index 3, which follows the requested column
					' order rather than the order the fields are declared in.
					mPrio = CInt(objRowElements(2).Value)
					mMode = CInt(objRowElements(3).Value)
					mInstruc1 = CStr(objRowElements(4).Value)
					mInstruc2 = CStr(objRowElements(5).Value)
					mComment = CStr(objRowElements(6).Value)
					mSourceRegion = CStr(objRowElements(7).Value)
					mSourceTable = CStr(objRowElements(8).Value)
					mTargetRegion = CStr(objRowElements(9).Value)
					mTargetTable = CStr(objRowElements(10).Value)
					mLastUser = CStr(objRowElements(11).Value)
					' Index 12 is the last of the thirteen requested columns, TIMESTAMP.
					mTimeStamp = CStr(objRowElements(12).Value)

				End If

			Catch ex As Exception
				If (IsNothing(ex.InnerException)) Then
					Throw New ApplicationException(ex.Message, ex)
				Else
					Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
				End If
			End Try

		End Sub

	End Class
End Namespace
