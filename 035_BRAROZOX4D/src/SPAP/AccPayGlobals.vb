Namespace SPAP

	Friend Module AccPayGlobals

#Region "Global Configuration"

        Public Const csLicenseKeyAccPay As String = "Context_AccPay"
		Public Const csLicenseKeyLineItems As String = "SPAPLineItems"

		Public csCtxAccPayDefaultClassifierPrefix As String = "Invoices" 'should be also the default tablename for LIS supplier data and the default search path in LineItems

		Public csVersion As String

		Public gSupportLogAccPay As Boolean = False
		Public gSupportLogCreditorSettings As Boolean = False

#End Region

#Region "Global Variables"

		Public CoreApplication As Zendelor.AddIn.DCore.Controller
		Public gCatDB As Zendelor.AddIn.DCAT.Database                   'Cataloge

		Public gContextEngine As Zendelor.AddIn.DContext.Context         'ContextEngine
		Public gDBooster As DXBooster                                   'Booster Dictionary
		Public gBooster As CBoost                                       'Booster for ImportFiles

		Public gRegionMessages As CRegionMessages

		Public gFieldMapping As CFieldMapping_AccPay                    'Field mapping within the Verification
		Public gDatabaseMapping As CDatabaseMapping_AccPay              'Mapping from Verification to Database

		Public gSPAP As SPAPCore
		Public gSPCore As SPCore.SPCore

		Friend gTraining As SPTraining
		Friend gMessageProperty As String = "SPMsg"

		''' <summary>
		''' Any failure, including gDBooster still being Nothing, surfaces as ApplicationException;
		''' the stack trace is added to the message only when the failure already had an inner
		''' exception.
		''' </summary>
		Public ReadOnly Property Support As CSupportStorage
			Get
				Try
					Return gDBooster.Support
				Catch ex As Exception
					If IsNothing(ex.InnerException) Then
						Throw New ApplicationException(ex.Message, ex)
					Else
						Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
					End If
				End Try
			End Get
		End Property

#End Region

		''' <summary>
		''' Up to 80 characters ending in a separator; the after-pattern starts with a separator and
		''' also accepts '+', which this one does not.
		''' </summary>
		Friend DirtBeforeRegExp As String = "(.{0,80}[.,;*/()\[\]:-])"
		Friend DirtAfterRegExp As String = "([.,;*/()\[\]:+-].{0,80})"

		''' <summary>
		''' SPAP stays Nothing until some other code assigns it.
		''' </summary>
		Friend Class Globals
			Friend Shared SPAP As Context_AccPay = Nothing
			' the field and database mappings are read through Globals as well
			Friend Shared ReadOnly Property gFieldMapping As CFieldMapping_AccPay
				Get
					Return AccPayGlobals.gFieldMapping
				End Get
			End Property
			Friend Shared ReadOnly Property gDatabaseMapping As CDatabaseMapping_AccPay
				Get
					Return AccPayGlobals.gDatabaseMapping
				End Get
			End Property
		End Class

	End Module

End Namespace
