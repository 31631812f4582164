' Holds five invoice-number regular expression patterns as string constants.
Namespace SPAP.Constants
    ''' <summary>
    ''' SAP_AP RegularExpressions
    ''' </summary>
    Friend Class RegExp
        ''' <summary>
        ''' Letter classes are lowercase only, so uppercase input matches only with case-insensitive
        ''' matching.
        ''' </summary>
        Public Const gl_InvoiceNumberRegExp1 As String = "([a-z]{0,2}[0-9]{2,12}[a-z]{0,3})"
        Public Const gl_InvoiceNumberRegExp2 As String = "([0-9a-z]{1,3}[0-9]{2,12}([./-][0-9a-z]{1,8})?)"
        Public Const gl_InvoiceNumberRegExp3 As String = "([0-9a-z]{1,3}[0-9]{2,12}[/-][0-9]{1,2}[./-][0-9]{1,4})"
        Public Const gl_InvoiceNumberRegExp4 As String = "([0-9a-z]{1,6}[./-][0-9a-z]{0,3}[0-9]{3,10}([./-][0-9a-z]{1,5})?)"
        ''' <summary>
        ''' The trailing digit run lies outside the group, so group 1 excludes it.
        ''' </summary>
        Public Const gl_InvoiceNumberRegExp5 As String = "([0-9]{1,2}/[0-9]{2,4}-[a-z]{0,2})[0-9]{4,12}"
    End Class
End Namespace
