Namespace SPAP
	''' <summary>
	''' SuportLogMessage
	''' </summary>
    <CLSCompliant(True)> _
	Friend Structure sSupportLogEvent
		''' <summary>
		''' EventID (optional)
		''' </summary>
		Public ID As Int32

        ''' <summary>
		''' Source of the message (mandatory)
		''' </summary>
		Public Source As String

		''' <summary>
		''' Messagetype (mandatory)
		''' </summary>
		Public Type As SupportLogEventType

		''' <summary>
		''' FunctionName (optional)
		''' </summary>
		Public FunctionName As String

		''' <summary>
		''' Message (mandatory)
		''' </summary>
		Public Message As String

		''' <summary>
		''' TimeStamp
		''' </summary>
		Public TimeStamp As Date
	End Structure


    ''' <summary>
    ''' SupportLogEventType
    ''' </summary>
    <CLSCompliant(True)> Friend Enum SupportLogEventType

        ''' <summary>
        ''' An error occured
        ''' </summary>
        ErrorEvent = 0


        ''' <summary>
        ''' Debugging message or milestone
        ''' </summary>
        DebugEvent = 1


        ''' <summary>
        ''' Informational message
        ''' </summary>
        InfoEvent = 2


        ''' <summary>
        ''' Noise
        ''' </summary>
        NoiseEvent = 9


    End Enum
End Namespace
