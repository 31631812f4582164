' Evaluates arithmetic text such as "2*3+4" or "@Betrag@/2" to a Double, where a name between @
' signs is read from a field region of the current result, and defines two read-only event
' argument types. The public three-argument Calculate puts the result, the controller and the
' machine's decimal separator into shared fields, then calls the recursive Calculate(MathString).
' That method uses SplitMathStr to cut the text into left operand, operator and right operand,
' builds a child CCalculate for each side and combines their values. Leaves are literals converted
' by ConvertFixDotAmount2Double, or placeholders resolved by CalculateValue. Problems collect in a
' shared message text read through ErrMsg, and the last value stays available to the LastValueAs
' functions.
Imports Zendelor.AddIn

Namespace SPAP

''' <summary>
''' Each instance is one node of an expression tree: an inner node keeps an operator and two
''' children, and a leaf keeps either a literal value or a placeholder name. The Shared fields are
''' common to all nodes and to every instance of the class.
''' </summary>
Class CCalculate
    ''' <summary>
    ''' Shared, so child nodes created during parsing see the same result; it is set only for the
    ''' length of the three-argument Calculate.
    ''' </summary>
    Private Shared m_Result As Zendelor.AddIn.DRID.RID
    Private Shared m_App As Zendelor.AddIn.DCore.Controller
    ''' <summary>
    ''' Decimal separator of the current culture, derived in the three-argument Calculate; every
    ''' conversion to Double depends on it.
    ''' </summary>
    Private Shared cDblSepChar As String
    ''' <summary>
    ''' Cleared at the start of each three-argument call and appended to by AddMsg from any node;
    ''' the two error paths in Calculate(MathString) overwrite it instead of appending.
    ''' </summary>
    Private Shared m_msg As String = ""
    ''' <summary>
    ''' Last result of the three-argument Calculate, formatted later by the LastValueAs functions.
    ''' </summary>
    Private Shared m_Value As Double
    Private m_Operation As String
    Private m_Left As CCalculate
    Private m_right As CCalculate
    ''' <summary>
    ''' Literal value of a leaf, returned by CalculateValue when no placeholder name is set.
    ''' </summary>
    Private m_Wert As Double = 0.0#
    ''' <summary>
    ''' Region name taken from between the @ signs of a placeholder leaf; empty means the leaf holds
    ''' a literal.
    ''' </summary>
    Private m_Platzhalter As String = ""
    ''' <summary>
    ''' True for an inner node with an operator and two children, False for a leaf; Calculate()
    ''' chooses between CalculateChildren and CalculateValue on it.
    ''' </summary>
    Private m_Knoten As Boolean
    Private m_Bracket As Boolean


    ''' <summary>
    ''' Returns the messages collected since the last three-argument Calculate; an empty text does
    ''' not prove a good result, because a zero divisor also yields 0 without a message.
    ''' </summary>
    Public ReadOnly Property ErrMsg() As String
        Get
            Try
                Return m_msg
            Catch ex As Exception
                ' Every method uses this wrapper: the exception is rethrown as an
                ' ApplicationException with the original as inner exception, and the stack trace
                ' is added to the message only when the original already had an inner exception.
                ' Each recursion level wraps again, so an error deep in the tree arrives nested
                ' once per level.
                If IsNothing(ex.InnerException) = True Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Joins each new message to earlier ones with " ?? ", so one evaluation can report several
    ''' failing placeholders at once.
    ''' </summary>
    Private Sub AddMsg(ByVal msg As String)
        Try
            If m_msg = "" Then
                m_msg = msg
            Else
                m_msg = m_msg & " ?? " & msg
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates a tree that Calculate(MathString) has already built, without parsing again;
    ''' placeholders resolve only while m_Result is set.
    ''' </summary>
    Private Function Calculate() As Double
        Try
            If m_Knoten = True Then
                Return CalculateChildren()
            Else
                Return CalculateValue()
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Evaluates both children and applies m_Operation. A division, integer division or modulo by
    ''' zero returns 0 instead of raising, and adds no message.
    ''' </summary>
    Private Function CalculateChildren() As Double
        Try
            ' An operator not listed here falls through the Select, and the function returns the
            ' default 0.
            Select Case m_Operation
                Case "+"
                    Return m_Left.Calculate + m_right.Calculate
                Case "-"
                    Return m_Left.Calculate - m_right.Calculate
                Case "*"
                    Return m_Left.Calculate * m_right.Calculate
                Case "/"
                    Dim left As Double = m_Left.Calculate
                    Dim right As Double = m_right.Calculate
                    If right = 0 Then
                        Return 0
                    End If
                    Return left / right
                Case "\" 'Integerdivision
                    Dim left As Double = m_Left.Calculate
                    Dim right As Double = m_right.Calculate
                    If right = 0 Then
                        Return 0
                    End If
                    ' CLng rounds both sides to whole numbers before dividing, with halves going
                    ' to the even neighbour, so 7.6 \ 2.5 becomes 8 \ 2 = 4.
                    Return CLng(left) \ CLng(right)
                Case "M" 'Modulo
                    Dim left As Double = m_Left.Calculate
                    Dim right As Double = m_right.Calculate
                    If right = 0 Then
                        Return 0
                    End If
                    ' CInt rounds to the Int32 range, and operands beyond it raise an
                    ' OverflowException that the wrapper passes on; 7.5 M 2 becomes 8 Mod 2 = 0.
                    Return CInt(left) Mod CInt(right)
            End Select
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the leaf's number: the literal m_Wert, or for a placeholder the text of the region
    ''' of that name in m_Result, converted according to the field state. Every failure returns 0,
    ''' and all of them except a non-numeric text in the first state branch record a message.
    ''' </summary>
    Private Function CalculateValue() As Double
        Try
            If m_Platzhalter = "" Then
                Return m_Wert
            End If
            If m_Result IsNot Nothing Then
                If m_Result.Regions.ItemExists(m_Platzhalter) Then
                    Dim rField As DRID.Field = m_Result.Regions.Item(m_Platzhalter).ToField
                    ' Only regions of field type have a value that can be read here; any other
                    ' region type is reported and yields 0.
                    If rField.RegionType = DRID.ERegionType.riField Then
                        Dim Val As String = rField.Value.Text
                        ' The two branches differ in order: this one tests the raw text first and
                        ' then looks at which separators occur, while the other normalises
                        ' separators first and tests afterwards.
                        If rField.State >= DRID.EState.New_Dic_Esti Or rField.State = DRID.EState.Nothing_Set Then

                            ' A non-numeric text leaves the function here with the default 0 and
                            ' no message.
                            If MyIsNumeric(Val) = False Then
                                Exit Function
                            End If

                            ' Without any separator the text is read as a whole number, so "1500"
                            ' gives 1500.
                            If InStr(Val, ".") = 0 And InStr(Val, ",") = 0 Then
                                Return CDbl(Val)
                            End If
                            ' A dot alone is taken as the decimal mark, so "12.50" gives 12.5
                            ' whatever the machine culture.
                            If InStr(Val, ".") > 0 And InStr(Val, ",") = 0 Then
                                Return ConvertFixDotAmount2Double(Val)
                            End If

                            ' With a comma present, the machine separator decides: on a comma
                            ' machine dots are thousands marks, so "1.234,56" becomes "1234.56"
                            ' and then 1234.56.
                            If cDblSepChar = "," Then
                                Val = Replace(Val, ".", "")
                                Val = Replace(Val, ",", ".")
                                Return ConvertFixDotAmount2Double(Val)
                            ElseIf cDblSepChar = "." Then
                                Val = Replace(Val, ",", "")
                                Return ConvertFixDotAmount2Double(Val)
                            Else
                                AddMsg("Unkown local machine delimiter: " & m_Platzhalter & " with content " & Val)
                                Return 0
                            End If

                        Else
                            ' Normalises to a dot decimal mark before the numeric test; for a
                            ' separator other than comma or dot the text stays unchanged.
                            If cDblSepChar = "," Then
                                Val = Replace(Val, ".", "")
                                Val = Replace(Val, ",", ".")
                            ElseIf cDblSepChar = "." Then
                                Val = Replace(Val, ",", "")
                            End If

                            If MyIsNumeric(Val) = False Then
                                AddMsg("Not numeric content: " & m_Platzhalter & " with content " & Val)
                                Return 0
                            End If

                            Dim d As Double = 0.0#
                            ' A conversion error is caught here and turned into a message and 0,
                            ' so it does not reach the outer wrapper.
                            Try
                                d = ConvertFixDotAmount2Double(Val)
                            Catch ex As Exception
                                AddMsg("Could not convert content: " & m_Platzhalter & " with content " & Val)
                                Return 0
                            End Try
                            Return d
                        End If
                    Else
                        AddMsg("Not a valid region: " & m_Platzhalter)
                        Return 0
                    End If
                Else
                    AddMsg("Region is not correct: " & m_Platzhalter)
                    Return 0
                End If
            Else
                ' m_Result is Nothing when Calculate(MathString) runs outside the three-argument
                ' entry, so placeholders then give 0 with this message.
                AddMsg("Result is unkown, Region " & m_Platzhalter & " can not be found")
                Return 0
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Entry point for one evaluation. The order matters: the buffer is cleared and the separator
    ''' derived before parsing, because ConvertFixDotAmount2Double and CalculateValue read them, and
    ''' m_Result must be set before any placeholder leaf is reached.
    ''' </summary>
    Public Function Calculate(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal App As Zendelor.AddIn.DCore.Controller, ByVal MathString As String) As Double
        Try
            m_msg = ""
            ' CStr formats 1.1 in the current culture, for example "1,1" or "1.1"; removing the
            ' digit 1 leaves only the decimal separator.
            cDblSepChar = Replace(CStr(1.1), "1", "")
            m_Result = Result
            m_App = App
            ' Kept in the shared m_Value so the LastValueAs functions can format it later without
            ' these arguments.
            m_Value = Calculate(MathString)
            Calculate = m_Value
            ' The result is released after a successful evaluation, so a later Calculate() on the
            ' built tree can no longer resolve placeholders.
            m_Result = Nothing
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Formats the last value with the given number of decimals through the controller's utilities;
    ''' m_App is only set by a previous three-argument Calculate.
    ''' </summary>
    Public Function LastValueAsDecimal(ByVal Precision As Integer) As String
        Try
            Return m_App.Utilities.DecimalFromVariant(m_Value, Precision)
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, with a precision of 0.
    ''' </summary>
    Public Function LastValueAsDecimal() As String
        Try
            Return m_App.Utilities.DecimalFromVariant(m_Value, 0)
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' CDec converts the last value to Decimal first, and a Double outside the Decimal range raises
    ''' an OverflowException there.
    ''' </summary>
    Public Function LastValueAsAmount() As String
        Try
            Return m_App.Utilities.AmountFromVariant(CDec(m_Value))
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    Private Function FindOperator(ByVal MathStr As String, ByRef PosFirstBracket As Integer, ByRef PosFirstOperator As Integer, ByRef Operatorchar As String) As Boolean
        Try
            Dim i As Integer
            Dim sChar As String
            For i = 1 To Len(MathStr) - 1
                sChar = Mid(MathStr, i, 1)
                If sChar = "(" Then
                    PosFirstBracket = i
                    Return True
                ElseIf sChar = "*" Or sChar = "/" Or sChar = "\" Or sChar = "+" Or sChar = "-" Or sChar = "M" Then
                    PosFirstOperator = i
                    Operatorchar = Mid(MathStr, i, 1)
                    Return True
                End If
            Next i
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Parses MathString into this node and returns its value. With an operator the text is split
    ''' into three pieces, and each side becomes a new child parsed recursively, so the tree grows
    ''' one level per split. Without an operator this node becomes a leaf. MathString is ByRef, so
    ''' trimming and removed outer brackets are written back to the caller's variable.
    ''' </summary>
    Public Function Calculate(ByRef MathString As String) As Double
        Try
            Dim PosFirstBracket As Integer = 0
            Dim PosFirstOperator As Integer = 0
            Dim Operatorchar As String = ""
            MathString = Trim(MathString)
            If FindOperator(MathString, PosFirstBracket, PosFirstOperator, Operatorchar) Then
                m_Knoten = True 'Es handelt sich um eine Berechnungmit Operator
                Dim ta() As String
                ta = SplitMathStr(MathString) 'handelt es sich um einen komplizierteren Mathstr, der gleich gesplittet und neu bewertet wird
                ' A single piece means no operator lies at the top level, as in "(2+3)" or
                ' "@Menge@"; the loop removes outer brackets until the text splits into three
                ' pieces or becomes a leaf.
                Do While UBound(ta) = 0
                    Dim s As String = ta.GetValue(0)
                    If Left(s, 1) = "(" And Right(s, 1) = ")" Then
                        ' For "(2+3)" this leaves "2+3", which splits into ["2","+","3"] and ends
                        ' the loop.
                        MathString = Mid(s, 2, Len(s) - 2) 'Die äußersten Klammern können weg
                        ta = SplitMathStr(MathString) 'neu berechnen
                    Else
                        ' The placeholder test is needed because FindOperator also reports an M
                        ' inside a placeholder name; such a text, or one without operators such as
                        ' the "5" left from "(5)", becomes a leaf.
                        If Not FindOperator(MathString, PosFirstBracket, PosFirstOperator, Operatorchar) Or (Len(MathString) > 2 And Left(MathString, 1) = "@" And Right(MathString, 1) = "@") Then
                            m_Knoten = False
                            If Len(MathString) > 2 And Left(MathString, 1) = "@" And Right(MathString, 1) = "@" Then
                                m_Platzhalter = Mid(MathString, 2, Len(MathString) - 2)
                            Else
                                ' Recursing on this same instance takes the leaf branch, which
                                ' sets m_Wert from the literal; the assignment then keeps that
                                ' value.
                                m_Wert = Calculate(MathString)
                            End If
                            Return CalculateValue()
                        End If
                        ' A single unbracketed piece that still holds an operator cannot be
                        ' parsed; this replaces the message buffer rather than appending.
                        m_msg = "Error: " & MathString
                        Return 0
                    End If
                Loop
                ' The children stay in m_Left, m_right and m_Operation, so the tree can be
                ' evaluated again through Calculate().
                If UBound(ta) = 2 Then
                    m_Operation = ta(1)
                    m_Left = New CCalculate
                    m_right = New CCalculate
                    Dim Left As Double = m_Left.Calculate(ta.GetValue(0))
                    Dim right As Double = m_right.Calculate(ta.GetValue(2))
                    ' Same rules as CalculateChildren, including 0 for a zero divisor, applied to
                    ' the values the children just returned.
                    Select Case m_Operation
                        Case "+"
                            Return Left + right
                        Case "-"
                            Return Left - right
                        Case "*"
                            Return Left * right
                        Case "/"
                            If right = 0 Then
                                Return 0
                            End If
                            Return Left / right
                        Case "\" 'Integerdivision
                            If right = 0 Then
                                Return 0
                            End If
                            Return CLng(Left) \ CLng(right)
                        Case "M" 'Modulo
                            If right = 0 Then
                                Return 0
                            End If
                            Return CInt(Left) Mod CInt(right)
                    End Select
                Else 'Unbearbeitbare MathString
                    m_msg = "Error: Converting " & MathString
                    Exit Function
                End If
            Else
                ' Leaf case: either a placeholder name or a literal number.
                m_Knoten = False
                If Len(MathString) > 2 And Left(MathString, 1) = "@" And Right(MathString, 1) = "@" Then
                    'dann ist es ein Platzhalter an einer Region z.b. "@Betrag@" 
                    'dann soll der Inhalt dieser Region berechnet werden
                    m_Platzhalter = Mid(MathString, 2, Len(MathString) - 2)
                Else
                    ' When both separators occur, their order decides which one is the decimal
                    ' mark; "1.234,56" and "1,234.56" both end as "1234.56".
                    If InStr(MathString, ",") > 0 And InStr(MathString, ".") > 0 Then
                        'Fall 1: "." steht vor dem "," Tausenderpunkt, tausche "." gegen "" und "," gegen "."
                        If InStr(MathString, ",") > InStr(MathString, ".") Then
                            MathString = Replace(MathString, ".", "")
                            MathString = Replace(MathString, ",", ".")
                        End If
                        'Fall 2: "." steht nach dem "," Dezimalpunkt; wir tun nichs außer dem "," zu entfernen
                        If InStr(MathString, ",") < InStr(MathString, ".") Then
                            ' After case 1 no comma is left, so in that case this replace changes
                            ' nothing.
                            MathString = Replace(MathString, ",", "")
                        End If
                    ElseIf InStr(MathString, ",") > 0 And InStr(MathString, ".") = 0 Then
                        ' A comma alone is the decimal mark, so "3,5" becomes "3.5".
                        MathString = Replace(MathString, ",", ".")
                    End If
                    'ab hier wird der "." immer als Dezimaltrenner angesehen
                    m_Wert = ConvertFixDotAmount2Double(MathString)
                End If
                ' Leaves return through CalculateValue, so a placeholder is already resolved while
                ' parsing.
                Return CalculateValue()
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Swaps every dot for the machine separator and calls CDbl in the current culture; on a comma
    ''' machine "12.5" becomes "12,5" and then 12.5. Text that MyIsNumeric rejects yields 0. The
    ''' argument is ByRef, so the caller's string is changed too.
    ''' </summary>
    Private Function ConvertFixDotAmount2Double(ByRef sFixAmount As String) As Double
        Try
            'Es wird davon ausgegangen, dass ein "." immer als Cent-Trenner verwendet werden soll

            sFixAmount = Replace(sFixAmount, ".", cDblSepChar)
            If MyIsNumeric(sFixAmount) Then
                ConvertFixDotAmount2Double = CDbl(sFixAmount)
            Else
                Return 0
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Splits only at the top level: characters inside brackets or between a pair of @ signs join
    ''' the current operand, so operators there are not split points. The result is either one piece
    ''' or exactly three pieces.
    ''' </summary>
    Private Function SplitMathStr(ByVal MathStr As String) As String()
        Try
            'splitet die Mathstr in ihrere arithmetischen Bestandteile auf z.B. "2*3+4" =["2","*","3","+","4"]
            'instring wird der Operator separiert, da dieser us einer Liste ["*","/","\","+","-","M"] stammen muss und entsprechend bewertet wird
            'insUnderstring sammelt die Zahlenwerte und kann auch einfach mal eine Bruchzahl sein
            Dim ta(0) As String
            ta(0) = ""
            Dim anzfirstbracket As Integer = 0     'zählt die geöffneten Klammern
            Dim anzatmark As Integer = 0           'zählt z.B. @Betrag1@+@Betrag2@
            Dim sChar As String = ""            'sChar = aktuelles Zeichen
            Dim insUnderstring As String = ""   'ist die zu bewertende String(Linke Seite der Rechnung am Anfang)
            Dim pos As Integer = 0 'pos zählt die Anzahl der Bestandteile der MathSrt
            Dim atpos As Integer = 0
            ' Brackets are counted before collecting and closed after, so both "(" and ")" stay in
            ' the operand text.
            For i As Integer = 1 To Len(MathStr)
                sChar = Mid(MathStr, i, 1) 'Nimmt das einzelene Zeichen für die Auswertung
                If sChar = "(" Then
                    anzfirstbracket = anzfirstbracket + 1 'zählt die Anzahl der Anfangsklammern
                End If
                ' atpos remembers the opening @, so the closing test below does not match that
                ' same character.
                If anzatmark = 0 And sChar = "@" Then
                    atpos = i
                    anzatmark = anzatmark + 1  'für die Platzhalter bei der Auswertung an einer Region "@Betrag@" 
                End If
                If anzfirstbracket > 0 Or anzatmark > 0 Then 'unter anzfirstbracket > 0 Or anzatmark > 0 werden geöffneten Klammern oder @-Zeichen gesammelt
                    insUnderstring = insUnderstring & sChar  'insunderstring ist der String, der vor einem arithmetischen Operator liegt "2" von 2*3
                Else
                    Select Case sChar
                        Case "*", "/", "\", "+", "-", "M"' "M" für Modulodivision
                            ' Each operator adds two slots, so operands sit at even indexes and
                            ' the upper bound stays even.
                            ReDim Preserve ta(pos + 2)
                            ta.SetValue(Trim(insUnderstring), pos)
                            ta.SetValue(sChar, pos + 1) 'Das Zeichen wird gespeichert "*","/","\","+","-","M"
                            pos = pos + 2 'setzt die Arrayposition um 2
                            insUnderstring = "" 'der TmpStorage wird wieder geleert
                        Case Else
                            insUnderstring = insUnderstring & sChar 'willkürlich eine Zahl, die angehängt wird
                    End Select
                End If
                If sChar = ")" Then
                    anzfirstbracket = anzfirstbracket - 1
                End If
                If anzatmark = 1 And sChar = "@" And i <> atpos Then
                    anzatmark = anzatmark - 1
                End If
            Next i
            ' The text after the last operator becomes the final operand; with no operator it is
            ' the only element.
            ta.SetValue(insUnderstring, pos)

            ' Second pass: strleft, strore and strright build a split at the last top-level + or
            ' -, while sAll, sLeft and sRight build a split at the last operator of any kind.
            Dim pl As Integer = 0
            Dim strleft As String = ""
            Dim strright As String = ""
            Dim strore As String = ""   'operator z.B. +,-
            Dim sAll As String = ""
            Dim sLeft As String = ""
            Dim sRight As String = ""
            If UBound(ta) > 0 Then
                For i As Integer = LBound(ta) To UBound(ta)
                    Dim strtt As String = Trim(ta(i))
                    Select Case strtt
                        'suche nach dem Operator + - , denn so ergibt sich der Aufbau =Left+Right 
                        Case "+", "-"
                            ' A + or - is a split point only at index 1 or after a non-empty
                            ' operand; after an empty operand, as in "2*-3", it is taken as a
                            ' sign.
                            If i = 1 OrElse Trim(ta(i - 1)) <> "" Then
                                ' Each later + or - moves everything before it to the left side,
                                ' which makes chains left-associative: "2-3-4" becomes
                                ' ["2-3","-","4"], giving (2-3)-4 = -5.
                                If pl > 0 Then
                                    strleft = strleft & strore & strright
                                    strright = ""
                                End If
                                pl = i
                                strore = strtt
                            End If
                    End Select
                    'nun werden die Bestandteile extrahiert
                    If pl = 0 Then
                        strleft = strleft & strtt
                    ElseIf pl > 0 And Not pl = i Then
                        strright = strright & strtt
                    End If
                    ' Pieces before the last operator join sAll, the last operator becomes sLeft,
                    ' and the final operand becomes sRight.
                    Select Case i
                        Case Is < UBound(ta) - 1
                            sAll = sAll & strtt
                        Case UBound(ta) - 1
                            sLeft = strtt
                        Case Else
                            sRight = sRight & strtt
                    End Select
                Next
            End If

            ' Operands and operators alternate in ta. If there is a "+" or "-" and there are more
            ' than three entries, the split is made at the last one. So "2*3+4"
            ' becomes ["2*3","+","4"] and the product is evaluated as one side. Otherwise the
            ' split is at the last operator, so "2*3*4" becomes ["2*3","*","4"].
            If pl > 0 And UBound(ta) > 2 Then
                ' Splitting at + or - before * and / gives the usual precedence: "2+3*4" becomes
                ' ["2","+","3*4"] and evaluates to 14.
                ReDim ta(2)
                ta(0) = strleft
                ta(1) = strore
                ta(2) = strright
            ElseIf UBound(ta) >= 2 Then
                ReDim ta(2)
                ta(0) = sAll
                ta(1) = sLeft
                ta(2) = sRight
            End If

            Return ta

        Catch ex As Exception
            If IsNothing(ex.InnerException) = True Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
End Class

''' <summary>
''' Read-only event data about one field region: source and target fields with mode, instructions,
''' comment and last user. The constructor is Friend, so only code in this assembly can create it.
''' </summary>
<System.CLSCompliant(True), System.Runtime.InteropServices.ComVisible(False)> _
Public Class CXBoostFuncArgs
    Inherits System.EventArgs

    Friend Sub New(ByVal oRegion As DRID.Field, ByVal oTargetRegion As DRID.Field, ByVal Mode As Integer, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal Comment As String, ByVal LastUser As String)
        MyBase.New()
        m_oRegion = oRegion
        m_oTargetRegion = oTargetRegion
        m_Mode = Mode
        m_Instruction = Instruction
        m_SecondInstruction = SecondInstruction
        m_Comment = Comment
        m_LastUser = LastUser
    End Sub

    Private m_oRegion As DRID.Field
    Private m_oTargetRegion As DRID.Field
    Private m_Mode As Integer
    Private m_Instruction As String
    Private m_SecondInstruction As String
    Private m_Comment As String
    Private m_LastUser As String

    Public ReadOnly Property Region() As Zendelor.AddIn.DRID.Field
        Get
            Return m_oRegion
        End Get
    End Property
    Public ReadOnly Property TargetRegion() As Zendelor.AddIn.DRID.Field
        Get
            Return m_oTargetRegion
        End Get
    End Property
    Public ReadOnly Property Mode() As Integer
        Get
            Return m_Mode
        End Get
    End Property

    Public ReadOnly Property Instruction() As String
        Get
            Return m_Instruction
        End Get
    End Property

    Public ReadOnly Property SecondInstruction() As String
        Get
            Return m_SecondInstruction
        End Get
    End Property

    Public ReadOnly Property Comment() As String
        Get
            Return m_Comment
        End Get
    End Property

    Public ReadOnly Property LastUser() As String
        Get
            Return m_LastUser
        End Get
    End Property
End Class

''' <summary>
''' Read-only event data for a document-level call, with the document, its result, the same
''' instruction fields as CXBoostFuncArgs, two execution flags and a priority.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False), System.CLSCompliant(True)> _
Public Class CXBoostFuncDocumentArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Values are stored as given without checks; Prio is 0 when the caller omits it.
    ''' </summary>
    Friend Sub New(ByVal oSuperDoc As DCore.SuperDoc, ByVal oResult As DRID.RID, ByVal Mode As Integer, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal Comment As String, ByVal LastUser As String, ByVal ProjectExecution As Boolean, ByVal OnCompleteExecution As Boolean, Optional ByVal Prio As Integer = 0)
        MyBase.New()
        m_oSuperDoc = oSuperDoc
        m_oResult = oResult
        m_Mode = Mode
        m_Instruction = Instruction
        m_SecondInstruction = SecondInstruction
        m_Comment = Comment
        m_LastUser = LastUser
        m_ProjectExecution = ProjectExecution
        m_OnCompleteExecution = OnCompleteExecution
        m_Prio = Prio
    End Sub

    Private m_Mode As Integer
    Private m_Instruction As String
    Private m_SecondInstruction As String
    Private m_Comment As String
    Private m_LastUser As String
    Private m_oSuperDoc As Zendelor.AddIn.DCore.SuperDoc
    Private m_oResult As DRID.RID
    Private m_ProjectExecution As Boolean
    Private m_OnCompleteExecution As Boolean
    Private m_Prio As Integer

    Public ReadOnly Property Mode() As Integer
        Get
            Return m_Mode
        End Get
    End Property

    Public ReadOnly Property Instruction() As String
        Get
            Return m_Instruction
        End Get
    End Property

    Public ReadOnly Property SecondInstruction() As String
        Get
            Return m_SecondInstruction
        End Get
    End Property

    Public ReadOnly Property Comment() As String
        Get
            Return m_Comment
        End Get
    End Property

    Public ReadOnly Property LastUser() As String
        Get
            Return m_LastUser
        End Get
    End Property
    Public ReadOnly Property oSuperDoc() As Zendelor.AddIn.DCore.SuperDoc
        Get
            Return m_oSuperDoc
        End Get
    End Property
    Public ReadOnly Property oResult() As DRID.RID
        Get
            Return m_oResult
        End Get
    End Property
    Public ReadOnly Property ProjectExecution() As Boolean
        Get
            Return m_ProjectExecution
        End Get
    End Property
    Public ReadOnly Property OnCompleteExecution() As Boolean
        Get
            Return m_OnCompleteExecution
        End Get
    End Property
    Public ReadOnly Property Prio() As Integer
        Get
            Return m_Prio
        End Get
    End Property
End Class

End Namespace
