Namespace SPCore
	''' <summary>
	''' defines the property containers.
	''' </summary>
    Friend Enum ePropertyContainer
		''' <summary>
		''' this editor is responsible for unregistered properties
		''' </summary>
		UnregisteredProperties = 1

		''' <summary>
		''' this editor is responsible for SPAP properties
		''' </summary>
		SPAP = 2
	End Enum
End Namespace
