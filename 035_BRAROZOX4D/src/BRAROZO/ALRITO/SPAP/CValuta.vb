' Fills the two discount terms and the net term of a document result (the date, days, percent and
' amount regions named by the PaymentTarget entries of the field mapping) from text found around
' anchor words. FindValuta drives one run: it gives up if any target region is designed, keeps the
' document and result in fields that every private step reads, puts anchor hits from a search into
' an internal working region, and lets ExpandRegions look each anchor up in a database table of
' expand rules, example texts and patterns. For each row, PrepareValues turns the pattern into a
' regular expression plus an extract rule, ExpandRegionExtractRegion widens the anchor's box,
' collects the text inside it and matches it, and TransferValues with TransferValue writes
' captured parts into empty target regions after ReformatValueAsType. The working region is
' removed afterwards only if this run created it, and problems are gathered in an error text read
' through GetErrors.
Imports BRAROZO.X4D
Imports System.Text.RegularExpressions
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DCAT
Imports Zendelor.GLOBALS_Interop
Imports BRAROZO.ALRITO.CAT
Imports BRAROZO.ALRITO.SPAP

Namespace Global.BRAROZO.ALRITO.SPAP
  <CLSCompliant(True)> _
  Public Class CValuta
    ''' <summary>
    ''' Characters that PreFormatFunc deletes one at a time from every candidate text; Reset fills
    ''' it.
    ''' </summary>
    Private m_Dust As String

    'Regular expressions for expanding regions.
    Private m_XDirtBeforeRegExp1 As String
    ''' <summary>
    ''' The 1 variants, used when the example text starts or ends with a digit, need a non-digit
    ''' right next to the captured value, so the value cannot begin or end inside a longer number;
    ''' the 2 variants accept any filler of 1 to 400 characters. ChooseDirtBefore and
    ''' ChooseDirtAfter pick between them.
    ''' </summary>
    Private m_XDirtAfterRegExp1 As String
    Private m_XDirtBeforeRegExp2 As String
    Private m_XDirtAfterRegExp2 As String

    Private m_VersionString As String
    Private m_DebugMode As Boolean
    ''' <summary>
    ''' Name of the working region that EnsureInternalRegion creates or reuses, ExecuteCustomSearch
    ''' fills with anchor hits and ExpandRegions reads.
    ''' </summary>
    Private m_InternalRegionName As String
    ''' <summary>
    ''' True only when EnsureInternalRegion had to create the working region in the current run;
    ''' RemoveInternalRegion removes it only then, so a region that was already in the result stays.
    ''' </summary>
    Private m_createdInternal As Boolean

    Private gPFRID As RID
    ''' <summary>
    ''' bError and sError hold what LogError collects; bError stays True until ResetError, while
    ''' reading GetErrors empties only sError.
    ''' </summary>
    Private bError As Boolean
    Private sError As String
    ''' <summary>
    ''' Pattern pieces that PrepareValues puts in place of the date, days, percent and amount tokens
    ''' of a database pattern; Reset sets the defaults and the RegExp properties can replace them.
    ''' </summary>
    Private mRegExpDatum As String
    Private mRegExpTage As String
    Private mRegExpProzent As String
    Private mRegExpBetrag As String
    ''' <summary>
    ''' Set by TransferValues when a VNT or V1P part is handled, and cleared at the start of each
    ''' ExpandRegions run.
    ''' </summary>
    Private bFoundNetto As Boolean
    Private bFoundValuta1 As Boolean
    ''' <summary>
    ''' The result and document of the current FindValuta call; every private step works on them, so
    ''' none of them may run before FindValuta has set them.
    ''' </summary>
    Private m_Result As RID
    Private m_SuperDoc As SuperDoc


    ReadOnly Property Version() As String
      Get
        Try
          Version = m_VersionString
        Catch exc As Exception
          ' Every member rewraps failures the same way: the exception becomes an
          ' ApplicationException with the original as inner exception, and when the original
          ' already had an inner exception its stack trace is added to the message.
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
    End Property



    ''' <summary>
    ''' Replaces the pattern used for V1D, V2D and VND tokens; the constructor runs Reset first, so
    ''' a value set afterwards stays until Reset is called again.
    ''' </summary>
    WriteOnly Property RegExpDate() As String
      Set(ByVal Value As String)
        Try
          mRegExpDatum = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    ''' <summary>
    ''' Replaces the pattern used for V1T, V2T and VNT tokens.
    ''' </summary>
    WriteOnly Property RegExpDays() As String
      Set(ByVal Value As String)
        Try
          mRegExpTage = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    ''' <summary>
    ''' Replaces the pattern used for V1P and V2P tokens.
    ''' </summary>
    WriteOnly Property RegExpPercent() As String
      Set(ByVal Value As String)
        Try
          mRegExpProzent = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    ''' <summary>
    ''' Replaces the pattern used for V1B and V2B tokens.
    ''' </summary>
    WriteOnly Property RegExpAmount() As String
      Set(ByVal Value As String)
        Try
          mRegExpBetrag = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property


    ''' <summary>
    ''' Returns the same table name as Name; ExpandRegions searches this table.
    ''' </summary>
    Public ReadOnly Property ValutaTableName() As String
      Get
        Try
          ValutaTableName = gDatabaseMapping.PaymentTarget.Name
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
    End Property


    Public ReadOnly Property Name() As String
      Get
        Try
          Name = gDatabaseMapping.PaymentTarget.Name
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Column that ExpandRegions compares exactly with the text of each anchor hit.
    ''' </summary>
    Public ReadOnly Property ColumnAnchor() As String
      Get
        Return gDatabaseMapping.PaymentTarget.ColumnAnchor
      End Get
    End Property

    ''' <summary>
    ''' Column holding the @-separated pattern that PrepareValues turns into a regular expression.
    ''' </summary>
    Public ReadOnly Property ColumnRegExp() As String
      Get
        Return gDatabaseMapping.PaymentTarget.ColumnRegExp
      End Get
    End Property

    ''' <summary>
    ''' Column holding the rule letters that Expand reads to widen the anchor box.
    ''' </summary>
    Public ReadOnly Property ColumnExpand() As String
      Get
        Return gDatabaseMapping.PaymentTarget.ColumnExpandRule
      End Get
    End Property

    ''' <summary>
    ''' Column holding the example text; its length sets the horizontal growth in Expand, and its
    ''' first and last characters choose the filler patterns.
    ''' </summary>
    Public ReadOnly Property ColumnExample() As String
      Get
        Return gDatabaseMapping.PaymentTarget.ColumnExample
      End Get
    End Property

    ''' <summary>
    ''' Column holding the group number; ExpandRegions asks for groups 3, 2, 1 and 0 in that order.
    ''' </summary>
    Public ReadOnly Property ColumnGroup() As String
      Get
        Return gDatabaseMapping.PaymentTarget.ColumnGroups
      End Get
    End Property

    ''' <summary>
    ''' To enable cropping we need a region to put together the partial regions.
    '''  Because this region could be overwritten with every call to content expand we had to create internal Regions
    ''' </summary>
    Public Property WorkingRegionName() As String
      Get
        Try
          WorkingRegionName = m_InternalRegionName
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try

      End Get
      Set(ByVal Value As String)
        Try
          ' Set this before FindValuta; if a region of the new name already exists in the result
          ' it is reused and left in place afterwards.
          m_InternalRegionName = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try

      End Set
    End Property

    ''' <summary>
    ''' These region-name properties read and write the shared field mapping in AccPayGlobals rather
    ''' than state of this instance, so a setter changes the target that TransferValues and
    ''' ReformatValueAsType use for every user of that mapping.
    ''' </summary>
    Public Property RegionName1Date() As String
      Get
        Try
          RegionName1Date = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Date
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Date = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName1Days() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Days
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Days = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName1Percent() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Percent
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Percent = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName1Amount() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Amount
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Amount = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    '2 
    Public Property RegionName2Date() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Date
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Date = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName2Days() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Days
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Days = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName2Percent() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Percent
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Percent = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionName2Amount() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Amount
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Amount = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionNameNetDate() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDate
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDate = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    Public Property RegionNameNetDays() As String
      Get
        Try
          Return AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDays
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal value As String)
        Try
          AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDays = value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property
    ''' <summary>
    ''' When True, ExpandRegionExtractRegion, TransferValues and TransferValue log each candidate,
    ''' pattern and transfer through LogMessage.
    ''' </summary>
    Public Property DebugModus() As Boolean
      Get
        Try
          DebugModus = m_DebugMode
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Get
      Set(ByVal Value As Boolean)
        Try
          m_DebugMode = Value
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try
      End Set
    End Property

    'This property gives access to the errors collected by this class and clears them.
    ReadOnly Property GetErrors() As String
      Get
        ' Reading this empties the collected text but leaves bError set, so Errors still reports
        ' True until ResetError runs.
        Dim sReturn As String
        sReturn = sError
        sError = ""
        Return sReturn
      End Get
    End Property

    ''' <summary>
    ''' Reset sets the default patterns, working region name and dirt characters, and clears the
    ''' errors.
    ''' </summary>
    Public Sub New()
      Try
        Reset()

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Restores every configurable default, undoing any RegExp or WorkingRegionName setting, and
    ''' clears the errors; m_Result and m_SuperDoc keep their values.
    ''' </summary>
    Friend Sub Reset()
      Try
        m_VersionString = "1.4 2007-08-27"
        m_DebugMode = False
        m_InternalRegionName = "cxdValuta"
        m_createdInternal = False

        'To gather a certain area around the Anker in x-direction.
        'That secures that only the first parameter is returned.
        m_XDirtBeforeRegExp1 = "(.{1,400}[^0-9])?"
        m_XDirtAfterRegExp1 = "([^0-9].{1,400})?"
        m_XDirtBeforeRegExp2 = "(.{1,400})?"
        m_XDirtAfterRegExp2 = "(.{1,400})?"

        'Regular expression for expanding regions.
        mRegExpDatum = "(([0-9]{2,2}|[0-9])[,./-][0-9]{1,2}[,./-](20)?[012][0-9])|" & _
                             "(20[012][0-9][,./-][0-9]{1,2}[,./-][0-9]{1,2})|" & _
                             "([0-9]{2,2}|[0-9])[,./-][a-zäöü]{3,10}(20)?[012][0-9]"

        ' Alternatives are tried longest first, so 120 is taken whole rather than as 12 or 1; a
        ' number cannot start with 0.
        mRegExpTage = "([1-9][0-9][0-9])|([1-9][0-9])|([1-9])"
        ' One or two digits without a leading zero, with up to three decimals after a comma or
        ' dot, for example 2,5 or 3.125.
        mRegExpProzent = "(([1-9][0-9])|([1-9]))([,.][0-9]{1,3})?"
        ' Starts with 1 to 9 and ends in a digit, with digits, commas and dots between, for
        ' example 1.234,56; a single digit matches as well.
        mRegExpBetrag = "[1-9]([0-9,.]*[0-9])?"

        'Everything what to take away when preformatting the searchResult
        m_Dust = " _'!;:()@=*&'°|+#[]" & Chr(34)

        ResetError()

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Cleans a candidate text before pattern matching: spaces and dirt go, commas become dots, and
    ''' dots survive only between two digits. Example: "Skonto: 3,5 0/0" becomes "Skonto:3.50/0",
    ''' then "Skonto:3.5%", and after the dirt step "Skonto3.5%"; an empty input gives an empty
    ''' result.
    ''' </summary>
    Private Function PreFormatFunc(ByVal sValue As String) As String
      'This routine removes the dirt and normalizes the dots and percent signs of a value.
      Dim sReturn As String

      Try
        sReturn = ""

        Dim sValueOriginal As String
        Dim i As Integer
        Dim aRepList(2)() As String

        sValueOriginal = sValue
        sValueOriginal = Replace(sValueOriginal, " ", "")

        ' Order matters: commas turn into dots before the dot rules below, so a decimal comma ends
        ' up as a dot between digits and is kept.
        aRepList(0) = New String() {",", "."}
        ' A "0/0" inside a date (a slash with digits on both sides before or after it, as in
        ' "10/05/2024") stays.
        aRepList(1) = New String() {"(?<![0-9]/[0-9]*)0/0(?![0-9]*/[0-9])", "%"}
        ' A dash directly after the percent sign is dropped, so 2%- reads as 2%.
        aRepList(2) = New String() {"%-", "%"}

        'replacement of typicall spacers to standardize the value.
        For i = LBound(aRepList) To UBound(aRepList)
          ' Each pair is applied as a regular expression in array order; the first and third pairs
          ' hold no special characters, so they replace literally.
          sValueOriginal = Regex.Replace(sValueOriginal, aRepList(i)(0), aRepList(i)(1))
        Next i

        'Take away all Dirt.
        For i = 1 To Len(m_Dust)
          ' Mid takes one dirt character at a time, so every listed character is removed wherever
          ' it occurs.
          sValueOriginal = Replace(sValueOriginal, Mid(m_Dust, i, 1), "")
        Next i

        'Reduce all doubledots
        While InStr(sValueOriginal, "..") > 0
          ' One Replace turns a run of three dots into two, so the loop repeats until no two dots
          ' are adjacent: "1...5" becomes "1..5" and then "1.5".
          sValueOriginal = Replace(sValueOriginal, "..", ".")
        End While

        'Take away last dots that are not in halfnumbers.
        If Len(sValueOriginal) > 1 Then
          'Take away firstdot.If length is at least 2 digits!
          If Left(sValueOriginal, 1) = "." Then
            sValueOriginal = Mid(sValueOriginal, 2, Len(sValueOriginal))
          End If

          'Take away last dot.If length is at least 2 digits!
          If Right(sValueOriginal, 1) = "." Then
            sValueOriginal = Mid(sValueOriginal, 1, Len(sValueOriginal) - 1)
          End If
        End If

        ' This local sError hides the class field, so failures of the dot patterns are not added
        ' to the collected errors.
        Dim sPhase0, sPhase1, aDots(2), sError As String

        'In case we have only dots insight the formatstring we delete them. Otherwise we made a decimalfraction out of them.
        ' This Values are constants.
        aDots(0) = "(.*[^0-9])([.]{1,10})([^0-9].*)"
        aDots(1) = "(.*[^0-9])([.]{1,10})([0-9].*)"
        aDots(2) = "(.*[0-9])([.]{1,10})([^0-9].*)"

        sPhase0 = "" : sPhase1 = "" : sError = ""

        ' aDots(0) finds dots between two non-digits, aDots(1) dots after a non-digit and before a
        ' digit, aDots(2) dots after a digit and before a non-digit. For each, the text before the
        ' dots (~1) and after them (~3) are joined without the dots until the pattern no longer
        ' matches; the part before always holds at least one character, so an empty sPhase0 means
        ' no match, and each pass removes a dot run, so the loop ends. Example: "Rabatt.3.5"
        ' becomes "Rabatt3.5".
        For i = LBound(aDots) To UBound(aDots)
          Dim bFound As Boolean
          bFound = True
          While bFound
            e_ProcessValueByFormatExp(aDots(i) & "~1", sValueOriginal, sPhase0, True, "", True, sError)
            If sPhase0 <> "" Then
              e_ProcessValueByFormatExp(aDots(i) & "~3", sValueOriginal, sPhase1, True, "", True, sError)
              sValueOriginal = sPhase0 & sPhase1
            Else
              bFound = False
            End If
          End While
        Next

        sReturn = sValueOriginal

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

      Return sReturn
    End Function

    ''' <summary>
    ''' Prepares one piece of a database pattern: drops spaces, apostrophes, exclamation marks,
    ''' semicolons, colons and equals signs, and turns commas into dots except inside braces, so a
    ''' quantifier such as {1,3} keeps its comma. Example: "2,5 {1,2}" becomes "2.5{1,2}".
    ''' </summary>
    Private Function PreFormatFunc_Internal(ByVal sValue As String) As String
      Try
        Dim i As Integer
        Dim sChar As String
        Dim iBrackets As Integer
        Dim sReturn As String
        sReturn = ""
        iBrackets = 0

        For i = 1 To Len(sValue)
          sChar = Mid(sValue, i, 1)
          Select Case sChar
            Case " "
              'Take away all spaces cause they are to much dirt in capture of money and date and can be seen by search on exact match most of this objects are a tring of numbers
            Case "'"
            Case "!"
            Case ";"
            Case ":"
            Case "="
            Case "{"
              iBrackets = iBrackets + 1
              sReturn = sReturn & sChar

            Case "}"
              iBrackets = iBrackets - 1
              sReturn = sReturn & sChar

            Case ","
              If iBrackets > 0 Then
                'Inside of brackets the comma stays, otherwise we put a decimaldot instead a comma
                sReturn = sReturn & sChar
              Else
                sReturn = sReturn & "."
              End If

            Case Else
              sReturn = sReturn & sChar
          End Select
        Next

        Return sReturn

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Fills the working region with anchor hits: each alternative of the search result becomes an
    ''' alternative of the working region with the same text, sheet and box. A missing SPAPintSPAP
    ''' template is logged and ends the step, and an empty result adds nothing, so ExpandRegions
    ''' then has no anchors to work on.
    ''' </summary>
    Private Sub ExecuteCustomSearch()
      Try

        If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") = False Then
          log_error("CValute:ExecuteCustomSearch", "Field SPAPintSPAP is missing! Search cannot be done.")
          Return
        End If

        ' The search string is the template name, an @, and the anchor text from the project
        ' resources.
        Dim res As SearchResult = App.Utilities.ExecuteSearch(m_SuperDoc, "SPAPintSPAP@" & BRAROZO.X4D.My.Resources.SPAPintValutaAnchor)

        If res Is Nothing OrElse res.IsEmpty Then
          Return
        End If

        ' Needs EnsureInternalRegion to have run, since the working region is looked up by name
        ' here.
        Dim region As Field = m_Result.Regions(m_InternalRegionName).ToField()

        For Each sm As SimpleMatch In res.Alternatives
          Dim v As Value = region.Alternatives.Create(-1)
          v.Text = sm.Value
          v.SheetIndex = sm.SheetIndex
          v.BoundingBox.SetCoordinates(sm.BoundingBox.Left, sm.BoundingBox.Top, sm.BoundingBox.Right, sm.BoundingBox.Bottom)
        Next

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Creates the working region as a string region when the result lacks it and records whether
    ''' it did, so RemoveInternalRegion undoes only its own creation.
    ''' </summary>
    Private Sub EnsureInternalRegion()
      Try
        Dim Result As Zendelor.AddIn.DRID.Region
        If m_Result.Regions.ItemExists(m_InternalRegionName) Then
          Result = m_Result.Regions.Item(m_InternalRegionName)
          m_createdInternal = False
        Else
          Result = m_Result.Regions.Create(m_InternalRegionName, Zendelor.AddIn.DRID.ERegionType.RTYPE_STRING)
          Result.State = EState.REGION_UNKNOWN  'This state shows if their are alternatives
          m_createdInternal = True
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Alternatives that ExecuteCustomSearch added to a region that already existed stay in that
    ''' region.
    ''' </summary>
    Private Sub RemoveInternalRegion()
      Try
        If m_createdInternal Then
          If m_Result.Regions.ItemExists(m_InternalRegionName) Then
            m_Result.Regions.Remove(m_InternalRegionName)
          End If
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub
    ''' <summary>
    ''' Runs one extraction on Result and returns True when the run finished, whether or not any
    ''' value was found; False means a target region is designed in Result or gContextEngine is not
    ''' set.
    ''' </summary>
    Public Function FindValuta(ByVal SuperDoc As SuperDoc, ByVal Result As RID) As Boolean

      Dim oResult As Boolean

      Try
        Dim sMethodName As String
        Dim Values As New List(Of String)(New String() {gFieldMapping.PaymentTarget1Amount, gFieldMapping.PaymentTarget1Date, _
          gFieldMapping.PaymentTarget1Days, gFieldMapping.PaymentTarget1Percent, _
          gFieldMapping.PaymentTarget2Amount, gFieldMapping.PaymentTarget2Date, _
          gFieldMapping.PaymentTarget2Days, gFieldMapping.PaymentTarget2Percent, _
          gFieldMapping.PaymentTargetNetDate, gFieldMapping.PaymentTargetNetDays})

        ' If any of the ten target regions counts as designed according to
        ' gSPCore.IsRegionDesigned, nothing is extracted and False is returned; the Finally block
        ' below still runs.
        For Each value As String In Values
          If gSPCore.IsRegionDesigned(value, Result) Then
            Return False
          End If
        Next

        sMethodName = "XValuta:FindValuta"
        Dim dtStartTime As Date, dtEndTime As Date

        dtStartTime = Now
        LogMessage(sMethodName, "Start::" & dtStartTime)

        ' Without a context engine nothing is done and oResult keeps its default False.
        If gContextEngine Is Nothing Then
          'do nothing
        Else

          ' Both fields must be set before any private step, since all of them work on m_Result
          ' and m_SuperDoc.
          m_SuperDoc = SuperDoc
          m_Result = Result

          ' Order matters: the region must exist before the search writes anchor hits into it, and
          ' ExpandRegions reads those hits.
          EnsureInternalRegion()

          ExecuteCustomSearch()

          If ExpandRegions() Then
            'Only if expand succesfull regions were filled we call find because find call rapair the regions.
            Cleanup()
          End If

          dtEndTime = Now
          LogMessage(sMethodName, "Finished::" & dtEndTime & ":: elapsed seconds " & DateDiff(DateInterval.Second, dtStartTime, dtEndTime))

          oResult = True
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      Finally
        Try
          ' Runs on every exit, including the early False return, and acts on whatever m_Result
          ' and m_createdInternal hold at that moment.
          RemoveInternalRegion()
        Catch exc As Exception
          If IsNothing(exc.InnerException) Then
            Throw New ApplicationException(exc.Message, exc)
          Else
            Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
          End If
        End Try

      End Try

      Return oResult

    End Function

    ''' <summary>
    ''' Widens the box x1, y1, x2, y2 in place according to the rule letters, matched without regard
    ''' to case: R grows right and L left by iDiffX, O grows up and U down by four box heights, F
    ''' makes the horizontal growth 1.3 times larger. A side without its letter grows by 10 instead.
    ''' </summary>
    Private Sub Expand(ByVal sExpand As String, ByRef x1 As Integer, ByRef x2 As Integer, ByRef y1 As Integer, ByRef y2 As Integer, _
                        ByVal iAnker As Integer, ByVal iComment As Integer)
      Try
        'the width expands with the length of the data comment as much as with the anchor
        Dim iDiffX, iDiffY As Double

        ' Box width divided (integer division) by the anchor length gives a width per character,
        ' multiplied by the example length plus 10. Example: width 100, anchor of 10 characters,
        ' example of 12 characters: 10 × 22 = 220, or 286 with F.
        iDiffX = (((x2 - x1) \ iAnker) * (iComment + 10))
        iDiffY = (y2 - y1)

        If InStr(UCase(sExpand), "F") > 0 Then
          iDiffX = iDiffX * 1.3
        End If

        If InStr(UCase(sExpand), "R") > 0 Then
          x2 = Math.Abs(CInt(x2 + iDiffX))
        Else
          x2 = x2 + 10
        End If

        If InStr(UCase(sExpand), "L") > 0 Then
          ' Growth past the left edge sets x1 to 0 rather than a negative value.
          If iDiffX < x1 Then
            x1 = Math.Abs(CInt(x1 - iDiffX))
          Else
            x1 = 0
          End If
        Else
          x1 = x1 - 10
        End If

        ' A side grown by only 10 can still go below 0 when the box starts near the edge, hence
        ' this clamp and the one for y1.
        If x1 < 0 Then x1 = 0

        If InStr(UCase(sExpand), "O") > 0 Then
          ' Example: a box 20 high grows 80 upward; when that reaches past the top, y1 becomes 0.
          If iDiffY * 4 < y1 Then
            y1 = Math.Abs(y1 - iDiffY * 4)
          Else
            y1 = 0
          End If
        Else
          y1 = y1 - 10
        End If

        If y1 < 0 Then y1 = 0

        If InStr(UCase(sExpand), "U") > 0 Then
          ' The right and lower edges are not limited to the sheet size here.
          y2 = Math.Abs(y2 + iDiffY * 4)
        Else
          y2 = y2 + 10
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Splits the extract rule at | and, for each part, maps its three-letter token to a target
    ''' region name and lets TransferValue copy the group named by the rest of the part out of
    ''' sValue. A part shorter than five characters or without ~ as its fourth character is logged
    ''' and skipped; an unknown token is logged and nothing is written for it.
    ''' </summary>
    Private Function TransferValues(ByVal sValue As String, ByVal sRegExp As String, ByVal sExRule As String, _
                                            ByVal ExpandedRegion As Field, ByVal SheetIndex As Integer) As Boolean
      Try
        Dim sMethodName As String
        ' ByVal sRegExp in this level is only p1~, p2~ and so on.
        'It relates the first parameter of sExRule to the first parameter of the regExp, the second parameter to the second parameter and so on
        'Parameter will be seperated by a |
        Dim sSubRegExp() As String
        Dim i As Integer

        sMethodName = "XValuta:TransferValues"
        TransferValues = False

        ' Example: "V1P~2|V1T~4" gives two parts; a rule without | is used as a single part.
        If InStr(sExRule, "|") > 0 Then
          sSubRegExp = Split(sExRule, "|")
        Else
          ReDim sSubRegExp(0)
          sSubRegExp(0) = sExRule
        End If

        If UBound(sSubRegExp) < 0 Then
          Exit Function
        End If

        If m_DebugMode Then LogMessage(sMethodName, "TransferValues: " & sValue & "::" & sRegExp & "::" & sExRule)

        For i = LBound(sSubRegExp) To UBound(sSubRegExp)
          ' "V1P~2" is the shortest valid form: five characters with ~ in fourth place.
          If Len(sSubRegExp(i)) < 5 Or InStr(sSubRegExp(i), "~") <> 4 Then
            'DebugLog,but no Messagebox cause at this level we cant pass any user intervention.
            LogMessage(sMethodName, sSubRegExp(i) & " ist fehlerhaft")
            LogError(sMethodName & "-" & sSubRegExp(i) & " is incorrect" & " | " & sRegExp)
          Else
            Dim sTarget As String
            sTarget = ""
            Select Case Left(sSubRegExp(i), 3)
              Case "V1D"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Date
              Case "V1P"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Percent
                ' bFoundValuta1 here and bFoundNetto below are set as soon as the token is seen,
                ' before TransferValue tries the copy.
                bFoundValuta1 = True
              Case "V1T"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Days
              Case "V1B"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Amount
              Case "V2D"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Date
              Case "V2P"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Percent
              Case "V2T"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Days
              Case "V2B"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Amount
              Case "VND"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDate
              Case "VNT"
                sTarget = AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDays
                bFoundNetto = True
              Case Else
                LogError(sMethodName & "-" & sSubRegExp(i) & " ist unknown" & " | " & sRegExp)
            End Select

            'Only if the target is known
            If sTarget <> "" Then
              ' Mid from position 4 keeps the ~ and the group number, for example ~2, which
              ' TransferValue appends to the pattern; the result of TransferValue is not used
              ' here.
              Call TransferValue(RegionName:=sTarget, sValue:=sValue, sRegExp:=sRegExp, Source:=Mid(sSubRegExp(i), 4, 10), ExpandedRegion:=ExpandedRegion, SheetIndex:=SheetIndex)
            End If

            TransferValues = True
          End If
        Next i

        ' Reaching this point always yields True, whatever the parts contained, so the caller
        ' learns only that the rule was processed.
        TransferValues = True

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function


    Private Function TransferValue(ByVal RegionName As String, ByVal sValue As String, ByVal sRegExp As String, ByVal Source As String,
                                   ByVal ExpandedRegion As Field, ByVal SheetIndex As Integer) As Boolean
      'this routine is called only from amount and transfer the (maybe) splitted values from amount into different targets that we know where this informations belongs to
      'That means this transfer works only if we can identify in the regexp different or more targets from the same origin.

      Const sMethodLeft As String = "XValuta:TransferValue:"

      ' Returns True whenever the target region exists, filled or not; False when the group could
      ' not be extracted or the region is missing.
      Try
        TransferValue = False

        ' Its own error text: the class's collected errors are added to by LogError alone.
        Dim sValueFound, sError As String

        sValueFound = "" : sError = ""

        ' The pattern followed by ~n asks for group n of sRegExp in sValue, for example group 2
        ' for a V1P~2 part.
        Call e_ProcessValueByFormatExp(sRegExp & Source, sValue, sValueFound, True, "", True, sError)

        If sError <> "" Then
          LogMessage(sMethodLeft, "XValuta: " & sValue & " could not be transformed with " & sRegExp & Source & ". Error was :" & sError)
          LogError(sError)
          'If a region cant be filled because of an ereror we stop the function here
          Exit Function
        End If

        If m_Result.Regions.ItemExists(RegionName) = True Then
          Dim TypedField As Field = m_Result.Regions.Item(RegionName).ToField()

          'Only if the Region is not filled get transfered. Some formats that are known be a masterdoc have priority than expanded regions.
          If TypedField.Value.Text = "" Then
            ' The box comes from the expanded region handed in, so every target filled from the
            ' same candidate gets that candidate's box rather than the box of its own part.
            m_Result.Regions(RegionName).BoundingBox.Assign(ExpandedRegion.BoundingBox)
            TypedField.SheetIndex = SheetIndex

            ' An empty reformatted value writes @ below, and that @ also keeps later rows from
            ' filling the target, since only an empty text is ever replaced.
            sValueFound = ReformatValueAsType(RegionName, sValueFound)

            If sValueFound <> "" Then
              TypedField.Value.Text = sValueFound
            Else
              If m_DebugMode = True Then LogMessage(sMethodLeft, "NOT filled Target(Full):" & RegionName & " Value=" & sValueFound)
              'Cause false transfers could generates some wrong information that is difficult to correct by eye
              TypedField.Value.Text = "@"
            End If

            TransferValue = True
            If m_DebugMode = True Then LogMessage(sMethodLeft, "Filled Target:" & RegionName & " Value=" & sValueFound)
          Else
            If m_DebugMode = True Then LogMessage(sMethodLeft, "NOT filled Target(Full):" & RegionName & " Value=" & sValueFound & " because contains " & TypedField.Value.Text)
          End If

          ' Because only empty targets are written, the first database row that reaches a target
          ' wins; ExpandRegions asks higher groups first.
          TransferValue = True
          Exit Function
        End If

        'If any check returns that nothing was filled that is a reason to tell the user about this regions is missing
        LogError("XValuta:TransferValue: Region not found " & RegionName)
        TransferValue = False

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function


    ''' <summary>
    ''' Brings an extracted text into the form of the target region's type: the region template's
    ''' type decides when a template exists, otherwise the region name decides. Anything it cannot
    ''' place is returned unchanged.
    ''' </summary>
    Private Function ReformatValueAsType(ByVal RegionName As String, ByVal Value As String) As String
      Dim retVal As String = ""

      Try
        Dim sGivenValue As String
        Dim sReturn As String
        Dim rt As RegionTemplate

        sReturn = ""
        ''The concept to pass the value back as something else is the weak here, cause it doesnt show that Getcontent retuns in a better structure as money-date and son on
        sGivenValue = Value

        If App.Config.CID.RegionTemplates.ItemExists(RegionName) Then
          rt = App.Config.CID.RegionTemplates(RegionName)
          Select Case rt.RegionType
            Case Zendelor.AddIn.DCID.ERegionType.RTYPE_MONEY
              sReturn = App.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.RTYPE_MONEY, sGivenValue, EFormatFieldFlag.FMT_FIELD__NORMAL, Nothing)
            Case Zendelor.AddIn.DCID.ERegionType.RTYPE_IDATE
              ' The success flag of String_MakeIDate is ignored, so a date that could not be read
              ' comes back with @ in it, for example @@@@-@@-@@.
              Call String_MakeIDate(sGivenValue, True, sReturn)
            Case Zendelor.AddIn.DCID.ERegionType.RTYPE_DECIMAL
              ''convert from comma is decimal-dot
              Dim sInt As String
              Dim sdec As String
              Dim td As DecimalTemplate = Nothing
              Dim precision As Integer = 2
              ' When both separators occur, the one nearer the end is the decimal mark and the
              ' other is removed. Example: "1.234,5" loses its dot, "1,234.5" its comma.
              If InStrRev(sGivenValue, ",") > 0 And InStrRev(sGivenValue, ".") > 0 Then
                If InStrRev(sGivenValue, ",") > InStrRev(sGivenValue, ".") Then
                  sGivenValue = Replace(sGivenValue, ".", "")
                Else
                  sGivenValue = Replace(sGivenValue, ",", "")
                End If
              End If
              ' A remaining comma becomes the decimal dot and the text is split at the first dot;
              ' without a dot the fraction is 0. Example: "1234,5" gives 1234 and 5.
              sGivenValue = Replace(sGivenValue, ",", ".")
              If InStr(sGivenValue, ".") > 0 Then
                sInt = Left(sGivenValue, InStr(sGivenValue, ".") - 1)
                sdec = Mid(sGivenValue, InStr(sGivenValue, ".") + 1, Len(sGivenValue))
              Else
                sInt = sGivenValue : sdec = "0"
              End If

              td = rt.RegionParameter.ToDecimalTemplate()
              precision = td.Precision
              ' Precision 0 keeps the integer part alone and drops the fraction.
              If precision = 0 Then
                sReturn = sInt
              Else
                sReturn = App.Utilities.DecimalFromComponents(sInt, sdec, precision)
              End If
            Case Else
              sReturn = sGivenValue
          End Select

        Else
          ' Without a template the mapping names decide: dates as in the template case, percents
          ' with two decimals, days unchanged, amounts as money.
          Select Case RegionName
            Case AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Date, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Date, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDate
              String_MakeIDate(sGivenValue, True, sReturn)
            Case AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Percent, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Percent
              ''convert from comma is decimal-dot
              Dim sInt As String
              Dim sdec As String

              ' Example: "2,5" gives integer 2 and fraction 5, built with precision 2.
              sGivenValue = Replace(sGivenValue, ",", ".")
              If InStr(sGivenValue, ".") > 0 Then
                sInt = Left(sGivenValue, InStr(sGivenValue, ".") - 1)
                sdec = Mid(sGivenValue, InStr(sGivenValue, ".") + 1, Len(sGivenValue))
              Else
                sInt = sGivenValue : sdec = "0"
              End If
              sReturn = App.Utilities.DecimalFromComponents(sInt, sdec, 2)
            Case AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Days, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Days, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTargetNetDays
              sReturn = sGivenValue
            Case AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget1Amount, AccPayGlobals.Globals.SPAP.FieldMapping.PaymentTarget2Amount
              sReturn = App.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.RTYPE_MONEY, sGivenValue, EFormatFieldFlag.FMT_FIELD__NORMAL, Nothing)
            Case Else
              sReturn = sGivenValue
          End Select
        End If

        retVal = sReturn

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

      Return retVal

    End Function

    ''' <summary>
    ''' Tries one database row on one anchor hit: widens the hit's box, reads the text inside it,
    ''' builds candidate texts, cleans each and looks for the row's expression in it, and passes
    ''' every match to TransferValues. Returns True when at least one TransferValues call did.
    ''' </summary>
    Private Function ExpandRegionExtractRegion(ByVal oAlt As Value, ByVal sExpand As String, ByVal sComment As String, _
                                            ByVal sRegExp As String, ByVal sExRule As String) As Boolean
      Try
        Dim bReturn As Boolean
        bReturn = False

        Const sMethodLeft As String = "XValuta:ExpandRegionExtractRegion"
        Dim sTarget As String, sError As String
        sTarget = "" : sError = ""

        If m_DebugMode = True Then
          LogMessage(sMethodLeft, oAlt.Text)
        End If

        Dim oSheet As Zendelor.AddIn.DRID.Sheet
        Dim x1, x2, y1, y2 As Integer
        Dim iAnker, iComment As Integer

        ' The lower limits keep Expand from dividing by a zero anchor length.
        iAnker = Len(oAlt.Text)
        If iAnker = 0 Then iAnker = 1
        iComment = Len(sComment)
        If iComment < 2 Then iComment = 2

        ' The box starts one unit wider than the hit on every side.
        x1 = oAlt.BoundingBox.Left - 1
        y1 = oAlt.BoundingBox.Top - 1
        x2 = oAlt.BoundingBox.Right + 1
        y2 = oAlt.BoundingBox.Bottom + 1

        Expand(sExpand, x1, x2, y1, y2, iAnker, iComment)

        Dim bVisible As Boolean
        bVisible = True

        Dim oRegion As Field
        Dim mytemp As List(Of CDic3Item)
        Dim r As CDic3Item

        ' Only an upper-case F sets the visibility flag handed to BoosterPeekFields to False,
        ' while Expand also accepts a lower-case f.
        If InStr(sExpand, "F") > 0 Then bVisible = False
        ' SheetIndex is zero-based here; a hit on a sheet the result lacks is skipped.
        If (m_Result.Sheets.Count > oAlt.SheetIndex) Then
          oSheet = m_Result.Sheets.Item(oAlt.SheetIndex)

          ' Reads the text inside the widened box into a string field;
          ' CreateAlternativesOutOfFieldContent works on its value and its alternatives.
          oRegion = BoosterPeekFields(m_SuperDoc, oAlt.SheetIndex, Zendelor.AddIn.DCID.ERegionType.RTYPE_STRING, x1, y1, x2, y2, "", bVisible, False, Nothing)
          If Not oRegion Is Nothing Then

            'Das ist eine Arbeitsfunktion in CValuta
            mytemp = CreateAlternativesOutOfFieldContent(oRegion, oAlt.Text, sExpand, x1, x2, y1, y2)

            'und jetzt testen
            For Each r In mytemp

              If m_DebugMode = True Then LogMessage(sMethodLeft, "Found: " & r.Value)
              ' Candidates are cleaned one by one; a candidate that cleans to empty text is
              ' skipped.
              r.Value = PreFormatFunc(r.Value)

              If m_DebugMode = True Then LogMessage(sMethodLeft, "Cleaned: " & r.Value)
              If r.Value <> "" Then
                If m_DebugMode = True Then LogMessage(sMethodLeft, "Searchpattern: " & sComment)
                ' First try: the expression anywhere in the text, group 2 being the whole
                ' expression match.
                e_ProcessValueByFormatExp("(.*)(" & sRegExp & ")(.*)~2", r.Value, sTarget, True, "", True, sError)
                If m_DebugMode = True Then LogMessage(sMethodLeft, "Search with: " & sRegExp)
                If sError <> "" Then LogError(sError)

                'Das Value mit Dreck dem Format entsprechend freistellen und alles dazwischen vorhanden belassen
                If sTarget = "" Then
                  'if there was no expanding to left then search on the left pattern too.
                  If InStr(sExpand, "L") = 0 Then
                    ' When the box was not widened to the left, the value is sought at the start
                    ' of the text followed by filler; when it was widened left but not right, at
                    ' the end after filler; the last try allows filler on both sides, and in all
                    ' of them the expression is group 1 or 2 as the ~ says.
                    If m_DebugMode Then LogMessage(sMethodLeft, "Search with: (" & sRegExp & ")" & ChooseDirtAfter(sComment) & "~1")

                    e_ProcessValueByFormatExp("(" & sRegExp & ")" & ChooseDirtAfter(sComment) & "~1", r.Value, sTarget, True, "", True, sError)
                    If sError <> "" Then LogError(sError)
                  ElseIf InStr(sExpand, "R") = 0 Then
                    If m_DebugMode Then LogMessage(sMethodLeft, "Search with: " & ChooseDirtBefore(sComment) & "(" & sRegExp & ")~2")

                    e_ProcessValueByFormatExp(ChooseDirtBefore(sComment) & "(" & sRegExp & ")~2", r.Value, sTarget, True, "", True, sError)
                    If sError <> "" Then LogError(sError)
                  End If

                  If sTarget = "" Then
                    If m_DebugMode Then LogMessage(sMethodLeft, "Search with: " & ChooseDirtBefore(sComment) & "(" & sRegExp & ")" & ChooseDirtAfter(sComment) & "~2")

                    e_ProcessValueByFormatExp(ChooseDirtBefore(sComment) & "(" & sRegExp & ")" & ChooseDirtAfter(sComment) & "~2", r.Value, sTarget, True, "", True, sError)
                    If sError <> "" Then LogError(sError)
                  End If
                End If

                If sTarget <> "" Then
                  If m_DebugMode = True Then LogMessage(sMethodLeft, "Matched: " & sTarget)
                  ' The candidate is copied into the field's value, which then carries the matched
                  ' text, so TransferValues receives the candidate's box through oRegion.
                  r.AssignTo(oRegion.Value)
                  oRegion.Value.Text = sTarget

                  If TransferValues(sTarget, sRegExp, sExRule, oRegion, oAlt.SheetIndex) = True Then bReturn = True
                End If
              End If
            Next

          End If
        End If

        Return bReturn

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    'hier kann die collection gnadenlos reduziert werden.
    'Dazu gibt es natürlich immer die methodik wenn eine argumentation stattfindet die sagt das eines raus fällt dann muss
    'auch das alles geömetrische raus
    'umgekehrt kann man davon ausgehen das etwas das außerhalb des field liegt nicht relevant ist.
    'es gilt wiederum eine achtung auf den rechtecken von alternativen die gleich sind. dazu kann man wieder einen erstellen aber das andere wird dann aufgelöst.
    Private Function CreateAlternativesOutOfFieldContent(ByVal oRegion As Field, ByVal CurrentAnker As String, ByVal sExpandRule As String, _
                                                           ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer) As List(Of CDic3Item)
      ' Builds the candidate texts for one peeked field. The first candidate is always the field's
      ' own value; then, for each alternative whose text equals the anchor text ignoring case,
      ' every alternative near that anchor box is joined into one more candidate.
      Try
        Dim BBAnker As New List(Of CDic3Item)
        Dim CurrentBBs As New List(Of CDic3Item)
        Dim Tries As New List(Of CDic3Item)
        Dim Found As New List(Of CDic3Item)

        Dim iAnker As Integer = Len(CurrentAnker)

        'Add ourselves to the list of new searchResults.
        Found.Add(New CDic3Item(oRegion.Value))

        Dim InitialValue As String
        InitialValue = oRegion.Value.Text

        'get all BBs to work with
        For Each alt As Value In oRegion.Alternatives
          ' Anchor boxes need the whole text to match; every alternative also goes into
          ' CurrentBBs, where the anchor's own box is found again below.
          If LCase(alt.Text) = LCase(CurrentAnker) Then
            BBAnker.Add(New CDic3Item(alt))
          End If

          CurrentBBs.Add(New CDic3Item(alt))
          Tries.Add(New CDic3Item(alt))
        Next

        'loop through and make alternatives out of it if needed
        If BBAnker.Count > 0 Then
          Dim OneAnkerIsMissing As Boolean = False
          'Iterate on all BB
          For Each BBA As CDic3Item In BBAnker
            OneAnkerIsMissing = False
            Dim ReplacedValue As String
            ReplacedValue = BBA.Value

            Dim myLen As Integer = BBA.Right - BBA.Left
            ' A box of zero or negative width jumps to the label after the loop, so the remaining
            ' anchor boxes of this field are not looked at.
            If myLen <= 0 Then
              GoTo Found_SERIENGRUPPEN
            Else
              'this is the offset to searcharea in x-direction
              ' 40 to 2,5 cms in xdirection and 2 times hight. Allready 2,5 cms in y direction engross 2 lines
              Dim iDist As Integer = System.Math.Min(40, CInt(Math.Round((myLen / iAnker) * 2.5)))
              ' iDist is the anchor's width per character times 2.5, at most 40; yDist is twice
              ' its height. Example: a box 120 wide for a 6-letter anchor and 15 high gives iDist
              ' min(40, 50) = 40 and yDist 30.
              Dim yDist As Integer = Math.Abs(CInt(CDbl(Math.Round(CDec(BBA.Bottom - BBA.Top))) * 2))

              'Mark first Datapoint and all next
              'Test if Datapoint is inside BBAnker
              'The BBDatapoint + margin' or only BBDatapoint (a check in checkonegroup maybe is with margin
              Dim FirstAlternativeWasFound As Boolean = False
              For Each BB As CDic3Item In CurrentBBs
                ' Tag 1 marks boxes still to be processed, 2 processed group members, 0 boxes
                ' outside the group; only the copy with the anchor's own box starts at 1.
                If BB.IsSameBB(BBA) Then
                  BB.Tag = 1
                  FirstAlternativeWasFound = True
                Else
                  BB.Tag = 0
                End If
              Next

              If FirstAlternativeWasFound Then
                'find all Groupmembers of all retreived (serial groupmembers)
                'test Datapoint if it is outside in yDistance
                'binde Datapoint
                'loop through all until it get stable
                Dim Retry As Boolean = True

                Do While Retry

                  ' Each tag-1 box tags every tag-0 box as 1 when IsInXDistance or IsInYDistance
                  ' accepts it, then becomes 2. Both tests measure from the anchor box BBA, so the
                  ' group is the set of boxes near the anchor, and the loop ends once a pass
                  ' leaves no box at 1.
                  For Each myDp As CDic3Item In CurrentBBs
                    If myDp.Tag = 1 Then
                      For Each BB As CDic3Item In CurrentBBs
                        If BB.Tag = 0 Then
                          If IsInXDistance(BBA, BB, iDist) Then
                            BB.Tag = 1
                          Else
                            If IsInYDistance(BBA, BB, yDist) Then
                              BB.Tag = 1
                            End If
                          End If
                        End If
                      Next
                      myDp.Tag = 2
                    End If
                  Next

                  'find all tagged Groupmembers
                  Retry = False
                  For Each myDp As CDic3Item In CurrentBBs
                    If myDp.Tag = 1 Then
                      Retry = True
                      Exit For
                    End If
                  Next
                Loop


                'Eliminate us and everything that is not tagged.
                BBA.Value = ""

                'add an alternative for the whole concatenable string
                For Each BB As CDic3Item In CurrentBBs
                  ' The texts of all tag-2 boxes, the anchor's own copy included, are appended to
                  ' the cleared anchor item in list order.
                  If BB.Tag = 2 Then
                    OneAnkerIsMissing = True
                    BBA.AddValuesBehind(BB, "")
                  End If
                Next

                If OneAnkerIsMissing Then
                  ' The joined text counts only when it differs from the anchor text and from the
                  ' whole field text, which is already the first candidate.
                  BBA.Value = Trim(BBA.Value)
                  'compare this value with the old one and ignore if equals.
                  If ReplacedValue <> BBA.Value Then
                    If InitialValue <> BBA.Value Then
                      LogMessage("XValuta:CreateAlternativesOutOfFieldContent", "found alternative: " & BBA.Value & ":: Original was " & InitialValue)
                      Found.Add(New CDic3Item(BBA))
                    End If
                  End If
                End If
              End If
            End If

          Next
Found_SERIENGRUPPEN:

          Tries.Clear()
          CurrentBBs.Clear()
          BBAnker.Clear()

        End If

        Return Found

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function


    ''' <summary>
    ''' Accepts BB as a neighbour on the anchor's line: the boxes must overlap vertically, and then
    ''' either overlap horizontally or leave a horizontal gap of at most MaxDist. Example: anchor
    ''' from 100 to 200, BB from 230 to 300 on the same line, MaxDist 40: gap 30, accepted.
    ''' </summary>
    Private Function IsInXDistance(ByVal BBAnker As CDic3Item, ByVal BB As CDic3Item, ByVal MaxDist As Integer) As Boolean
      Try
        IsInXDistance = False

        If BBAnker.Bottom < BB.Top Then Exit Function
        If BBAnker.Top > BB.Bottom Then Exit Function
        If BBDistance(BBAnker.Top + (BBAnker.Bottom - BBAnker.Top Mod 2), BB.Top + ((BB.Bottom - BB.Top) Mod 2)) > BBAnker.Bottom - BBAnker.Top Mod 2 Then Exit Function

        If BBAnker.Left = BB.Left And BBAnker.Right = BB.Right And BBAnker.Top = BBAnker.Top And BBAnker.Bottom = BBAnker.Bottom Then
          Return True

        ElseIf BBAnker.Left <= BB.Left And BB.Left <= BBAnker.Right Then
          Return True
        ElseIf BBAnker.Left <= BB.Right And BB.Right <= BBAnker.Right Then
          Return True
        ElseIf BB.Left <= BBAnker.Right And BBAnker.Right <= BB.Right Then
          Return True
        ElseIf BB.Left <= BBAnker.Left And BBAnker.Left <= BB.Right Then
          Return True

        ElseIf BBAnker.Left >= BB.Right Then
          If BBDistance(BBAnker.Left, BB.Right) <= MaxDist Then
            Return True
          Else
            Return False
          End If

        ElseIf BBAnker.Right <= BB.Left Then
          If BBDistance(BBAnker.Right, BB.Left) <= MaxDist Then
            Return True
          Else
            Return False
          End If
        End If

        Return False

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Accepts BB above or below the anchor: the vertical gap may be at most MaxDist, and
    ''' horizontally the boxes must overlap or be at most MaxDist apart, so one number limits both
    ''' directions. Example: anchor bottom 120, BB top 150, MaxDist 40, overlapping columns:
    ''' accepted.
    ''' </summary>
    Private Function IsInYDistance(ByVal BBAnker As CDic3Item, ByVal BB As CDic3Item, ByVal MaxDist As Integer) As Boolean
      Try
        IsInYDistance = False

        If BBAnker.Top > BB.Bottom Then
          If BBAnker.Top - BB.Bottom > MaxDist Then Exit Function
        End If

        If BBAnker.Bottom < BB.Top Then
          If BB.Top - BBAnker.Bottom > MaxDist Then Exit Function
        End If

        If BBAnker.Left = BB.Left And BBAnker.Right = BB.Right And BBAnker.Top = BBAnker.Top And BBAnker.Bottom = BBAnker.Bottom Then
          Return True
        ElseIf BBAnker.Left <= BB.Left And BB.Left <= BBAnker.Right Then
          Return True
        ElseIf BBAnker.Left <= BB.Right And BB.Right <= BBAnker.Right Then
          Return True
        ElseIf BB.Left <= BBAnker.Right And BBAnker.Right <= BB.Right Then
          Return True
        ElseIf BB.Left <= BBAnker.Left And BBAnker.Left <= BB.Right Then
          Return True
        ElseIf BBAnker.Left >= BB.Right Then
          If BBDistance(BBAnker.Left, BB.Right) <= MaxDist Then
            Return True
          Else
            Return False
          End If
        ElseIf BBAnker.Right <= BB.Left Then
          If BBDistance(BBAnker.Right, BB.Left) <= MaxDist Then
            Return True
          Else
            Return False
          End If
        End If

        Return False

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Absolute difference of two coordinates; the order of the arguments does not matter.
    ''' </summary>
    Private Function BBDistance(ByVal v1 As Integer, ByVal v2 As Integer) As Integer
      Try
        If v1 > v2 Then
          Return Math.Abs(v1 - v2)
        Else
          Return Math.Abs(v2 - v1)
        End If
      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Example: for an example text such as "2% 14 Tage", MyIsNumeric accepts the first character
    ''' 2, so the filler before the value must end in a non-digit.
    ''' </summary>
    Private Function ChooseDirtBefore(ByVal sComment As String) As String
      Try
        If MyIsNumeric(Left(sComment, 1)) Then
          Return m_XDirtBeforeRegExp1
        Else
          Return m_XDirtBeforeRegExp2
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' The same choice by the example's last character: "2% 14 Tage" ends in e, so the filler after
    ''' the value may be anything.
    ''' </summary>
    Private Function ChooseDirtAfter(ByVal sComment As String) As String
      Try
        If MyIsNumeric(Right(sComment, 1)) Then
          Return m_XDirtAfterRegExp1
        Else
          Return m_XDirtAfterRegExp2
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Works through the database table for every anchor hit in the working region, one group at a
    ''' time. For each anchor text and group it fetches up to 1000 exactly matching rows, prepares
    ''' each row's pattern and tries it with ExpandRegionExtractRegion. Returns True when any row
    ''' transferred values; without the database it returns False at once.
    ''' </summary>
    Private Function ExpandRegions() As Boolean
      Try
        Dim TypeOfSearch As EDBSearchMode
        Dim sError As String = ""

        'I didnt mix the process because when changing anything like the order in one part the other must
        'very carfully be taken to fit after. the logic comes first here.

        TypeOfSearch = EDBSearchMode.ExactMatch
        ExpandRegions = False

        Dim db As Database = App.Utilities.CATDatabase
        If db Is Nothing Then Exit Function

        bFoundNetto = False
        bFoundValuta1 = False

        ' Four passes with group values 3, 2, 1 and 0; since TransferValue fills only empty
        ' targets, rows of a higher group take precedence.
        Dim iBreaker As Integer = 3
        Do
          ' The working region is looked up again on each pass; its alternatives are the anchor
          ' hits from ExecuteCustomSearch.
          Dim datapointField = m_Result.Regions(m_InternalRegionName).ToField()
          For Each dp As Value In datapointField.Alternatives

            Dim arr_match As Integer()
            ' Both the anchor text and the group number, as text, must match exactly.
            arr_match = db.FullMatch(gDatabaseMapping.PaymentTarget.Name, _
                                  New String() {gDatabaseMapping.PaymentTarget.ColumnAnchor, gDatabaseMapping.PaymentTarget.ColumnGroups}, _
                                  New String() {dp.Text, CStr(iBreaker)}, _
                                  New EDBSearchMode() {TypeOfSearch, TypeOfSearch}, 1000)

            ' An empty result array means no row for this anchor and group.
            If UBound(arr_match) >= 0 Then
              For i As Integer = LBound(arr_match) To UBound(arr_match)
                Dim sExpandRule As String = db.Select(gDatabaseMapping.PaymentTarget.Name, gDatabaseMapping.PaymentTarget.ColumnExpandRule, arr_match(i))
                Dim sComments As String = db.Select(gDatabaseMapping.PaymentTarget.Name, gDatabaseMapping.PaymentTarget.ColumnExample, arr_match(i))
                Dim sRegExp As String = db.Select(gDatabaseMapping.PaymentTarget.Name, gDatabaseMapping.PaymentTarget.ColumnRegExp, arr_match(i))
                Dim sExRule As String = ""

                ' PrepareValues replaces sRegExp with the finished expression and sets sExRule; a
                ' pattern without @ is logged and the row is skipped.
                If Not PrepareValues(sExpandRule, sComments, sRegExp, sExRule, sError) Then
                  LogError(sError)
                ElseIf ExpandRegionExtractRegion(dp, sExpandRule, sComments, sRegExp, sExRule) = True Then
                  ExpandRegions = True
                End If
              Next
            End If

          Next
          iBreaker -= 1
        Loop Until iBreaker < 0

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function


    ''' <summary>
    ''' FindValuta calls this only when ExpandRegions returned True.
    ''' </summary>
    Private Sub Cleanup()
      'In case of Valuta the search gives no values. It is used only to capsulize the expandregions inside the work.

    End Sub

    Private Function PrepareValues(ByVal sExpand As String, ByVal sComment As String, _
                                   ByRef sRegExp As String, ByRef sExRule As String, ByRef sError As String) As Boolean
      'This function checks all things from DB
      'This is a collection of information from DB prior to the analysze that are checks to see if all seems to be logic.
      'This Function only Expand Rules related and have to be called prior to any other work with RegExp.
      Const sMethodLeft As String = "XValuta:PrepareValues:"

      sExRule = ""
      PrepareValues = False

      Try
        If InStr(sRegExp, "@") > 0 Then
          'Simulate that is part of the format-lang.
          Dim sSplit() As String, sFormatString() As String
          Dim i As Integer
          Dim j As Integer
          ReDim sFormatString(-1)
          ' Each piece is cleaned with PreFormatFunc_Internal and empty pieces are dropped, so
          ' "@V1D" gives the single piece V1D, numbered 1.
          sSplit = Split(sRegExp, "@")
          ReDim sFormatString(UBound(sSplit))

          j = 0
          For i = LBound(sSplit) To UBound(sSplit)
            sSplit(i) = PreFormatFunc_Internal(sSplit(i))
            ''Copy the generated value to the regexformstring
            If sSplit(i) <> "" Then
              sFormatString(j) = sSplit(i)
              j = j + 1
            End If
          Next i

          ' When every piece is empty, as for "@", the array becomes empty, sRegExp ends up empty
          ' and the function still returns True.
          ReDim Preserve sFormatString(j - 1)

          ' A token's number is its position among the kept pieces counted from 1, each piece
          ' being wrapped in its own parentheses below. Example: "Skonto@V1P@%@V1T@Tage" gives the
          ' pieces Skonto, V1P, %, V1T and Tage, the extract rule "V1P~2|V1T~4", and the
          ' expression (Skonto)(percent pattern)(%)(days pattern)(Tage).
          For i = LBound(sFormatString) To UBound(sFormatString)
            Select Case sFormatString(i)
              Case "V1D", "V2D", "VND"
                'A date target gets the date expression
                sExRule = AddExtractRule(sExRule, sFormatString(i) & "~" & (i + 1))
                sFormatString(i) = mRegExpDatum
              Case "V1T", "V2T", "VNT"
                'A days target gets the days expression
                sExRule = AddExtractRule(sExRule, sFormatString(i) & "~" & (i + 1))
                sFormatString(i) = mRegExpTage
              Case "V1P", "V2P"
                'A percent target gets the percent expression
                sExRule = AddExtractRule(sExRule, sFormatString(i) & "~" & (i + 1))
                sFormatString(i) = mRegExpProzent
              Case "V1B", "V2B"
                sExRule = AddExtractRule(sExRule, sFormatString(i) & "~" & (i + 1))
                sFormatString(i) = mRegExpBetrag
              Case Else
                ' Other pieces are taken as literal pattern text and cleaned a second time.
                sFormatString(i) = PreFormatFunc_Internal(sFormatString(i))
            End Select
          Next i

          sRegExp = ""

          For i = LBound(sFormatString) To UBound(sFormatString)
            sRegExp = sRegExp & "(" & sFormatString(i) & ")"
          Next i

          PrepareValues = True
        Else
          sError = sMethodLeft & "No Target found in " & sRegExp
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function


    ''' <summary>
    ''' Joins rule parts with |, which TransferValues splits on; the first part is returned alone.
    ''' </summary>
    Private Function AddExtractRule(ByVal sExRule As String, ByVal sAddRule As String) As String
      Try
        If sExRule = "" Then
          Return sAddRule
        Else
          Return sExRule & "|" & sAddRule
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Collects messages on separate lines and sets the error flag; nothing is shown to the user
    ''' here.
    ''' </summary>
    Private Sub LogError(ByVal sMsg As String)
      Try
        bError = True
        If sError <> "" Then
          sError = sError + ControlChars.NewLine + sMsg
        Else
          sError = sMsg
        End If
      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Reset calls this too, so a new instance starts without errors.
    ''' </summary>
    Public Sub ResetError()
      Try
        bError = False
        sError = ""
      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Stays True after GetErrors has emptied the text, until ResetError runs.
    ''' </summary>
    Public Function Errors() As Boolean
      Try
        Errors = bError

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''The validation of Datestructure, seperator and header is done now always before the fields are read the first time
    ''All parameter setttings and other oculd not be validated so we assume they are ok after checking the header and the file
    Public Function String_MakeIDate(ByVal datum As String, ByVal fl_newdate As Boolean, ByRef outvalue As String) As Boolean
      ' Turns a date text into YYYY-MM-DD by way of String_MakeDate; outvalue always receives a
      ' result, and the return value is True only when it holds no @. An empty input leaves
      ' outvalue empty and returns False. Example: "5.3.24" with fl_newdate True becomes
      ' 05.03.2024 and then 2024-03-05.
      Dim tag, monat, jahr, ret As String
      String_MakeIDate = False

      Try
        tag = ""
        monat = ""
        jahr = ""
        ret = datum
        String_MakeIDate = False

        outvalue = ret
        If ret <> "" Then
          ret = String_MakeDate(ret, fl_newdate)
          Dim trenner As String
          trenner = ""
          Dim teile() As String, anzahl As Integer
          teile = Split(ret, ".")
          anzahl = UBound(teile)
          ' Three dot parts are read as day, month, year; three dash parts as year, month, day.
          If anzahl = 2 Then
            tag = teile(0)
            monat = teile(1)
            jahr = teile(2)
            trenner = "."
          Else
            teile = Split(ret, "-")
            If UBound(teile) = 2 Then
              tag = teile(2)
              monat = teile(1)
              jahr = teile(0)
              trenner = "-"
            End If
          End If
          ' A text that splits into neither form gives @@@@-@@-@@.
          If trenner = "" Then
            outvalue = "@@@@-@@-@@"
          Else
            ' A one-character day or month gets a leading 0; any length other than 1 or 2 becomes
            ' @@.
            If Len(tag) = 1 Then
              tag = "0" & tag
            ElseIf Len(tag) <> 2 Then
              tag = "@@"
            End If
            If Len(monat) = 1 Then
              monat = "0" & monat
            ElseIf Len(monat) <> 2 Then
              monat = "@@"
            End If
            ' fl_newdate picks the century for a two-digit year: 24 becomes 2024, or 1924 when it
            ' is False.
            If Len(jahr) = 2 Then
              If fl_newdate = True Then
                jahr = "20" & jahr
              Else
                jahr = "19" & jahr
              End If
            ElseIf Len(jahr) = 4 Then
              ' A four-character year ending in @@ whose first two characters are not a century
              ' takes them as the year: 24@@ becomes 2024 when fl_newdate is True.
              If (InStr(Left(jahr, 2), "@") = 0 And Left(jahr, 2) <> "20" And Left(jahr, 2) <> "19") And Mid(jahr, 3) = "@@" Then
                If fl_newdate = True Then
                  jahr = "20" & Left(jahr, 2)
                Else
                  jahr = "19" & Left(jahr, 2)
                End If
              ElseIf jahr = "@@@@" And fl_newdate = True Then
                teile = Split(ret, ".")
                If UBound(teile) = 2 Then
                  If Len(teile(2)) = 2 Then
                    jahr = "20@@"
                  ElseIf Len(teile(2)) = 4 Then
                    jahr = Left(teile(2), 2) & "@@"
                  End If
                End If
              End If
            ElseIf Len(jahr) > 4 Then
              jahr = "@@@@"
            End If
            outvalue = jahr & "-" & monat & "-" & tag
          End If
          If InStr(outvalue, "@") > 0 Then
            String_MakeIDate = False
          Else
            String_MakeIDate = True
          End If
        End If

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

      Return String_MakeIDate
    End Function

    ''' <summary>
    ''' Normalises a date text to "DD.MM.YYYY". Spaces are removed, slash, comma and dash become
    ''' dots, and month names become numbers. Texts that cannot be read come back cleaned but
    ''' otherwise unchanged.
    ''' </summary>
    Public Function String_MakeDate(ByVal value As String, ByVal fl_newdate As Boolean) As String
      Dim sTag As String, sMonth As String, sJahr As String
      Dim sCleaned As String
      Dim sReturn As String
      Dim avDatumsTeile() As String

      Try
        sTag = ""
        sMonth = ""
        sJahr = ""

        ' Upper-casing lets the month names below match in capitals, and removing spaces lets "5.
        ' März 24" be read like "5.MÄRZ24".
        sCleaned = UCase(Replace(value, " ", ""))
        sCleaned = Replace(sCleaned, "/", ".")
        sCleaned = Replace(sCleaned, ",", ".")
        sCleaned = Replace(sCleaned, "-", ".")

        avDatumsTeile = Split(sCleaned, ".")
        ' Three dot-separated parts are padded to two-digit day and month and then joined without
        ' separators. Example: "5.3.24" becomes "050324". A four-digit first part is the year of a
        ' year-month-day date, so the parts are turned round first: "2024.2.1" becomes "01022024".
        If UBound(avDatumsTeile) = 2 Then
          If Len(avDatumsTeile(0)) = 4 Then Array.Reverse(avDatumsTeile)
          sTag = avDatumsTeile(0)
          sTag = Right("00" & sTag, 2)
          sMonth = avDatumsTeile(1)
          sMonth = Right("00" & sMonth, 2)
          sJahr = avDatumsTeile(2)

          sReturn = sTag & sMonth & sJahr
        Else
          sReturn = Replace(sCleaned, ".", "")
        End If

        ' Reached when letters remain, usually a month name. Example: "5.März 24" is 5MÄRZ24 after
        ' the first step, becomes 5.03.24 here and 050324 below.
        If Not MyIsNumeric(sReturn) Then
          ' Full names come before their abbreviations, since replacing JAN first would leave UAR
          ' behind in JANUAR.
          sReturn = Replace(sReturn, "JANUAR", ".01.")
          sReturn = Replace(sReturn, "JAN", ".01.")
          sReturn = Replace(sReturn, "FEBRUAR", ".02.")
          sReturn = Replace(sReturn, "FEB", ".02.")
          sReturn = Replace(sReturn, "MAERZ", ".03.")
          sReturn = Replace(sReturn, "MÄRZ", ".03.")
          sReturn = Replace(sReturn, "MAR", ".03.")
          sReturn = Replace(sReturn, "MAE", ".03.")
          sReturn = Replace(sReturn, "BAE", ".03.")
          sReturn = Replace(sReturn, "MÄE", ".03.")
          sReturn = Replace(sReturn, "HAE", ".03.")
          sReturn = Replace(sReturn, "APRIL", ".04.")
          sReturn = Replace(sReturn, "APR", ".04.")
          sReturn = Replace(sReturn, "ÄPR", ".04.")
          sReturn = Replace(sReturn, "APH", ".04.")
          sReturn = Replace(sReturn, "APB", ".04.")
          sReturn = Replace(sReturn, "MAY", ".05.")
          sReturn = Replace(sReturn, "MAI", ".05.")
          sReturn = Replace(sReturn, "JUNI", ".06.")
          sReturn = Replace(sReturn, "JUN", ".06.")
          sReturn = Replace(sReturn, "JULI", ".07.")
          sReturn = Replace(sReturn, "JUL", ".07.")
          sReturn = Replace(sReturn, "AUGUST", ".08.")
          sReturn = Replace(sReturn, "AUG", ".08.")
          sReturn = Replace(sReturn, "SEPTEMBER", ".09.")
          sReturn = Replace(sReturn, "SEP", ".09.")
          sReturn = Replace(sReturn, "OKTOBER", ".10.")
          sReturn = Replace(sReturn, "OCT", ".10.")
          sReturn = Replace(sReturn, "OKT", ".10.")
          sReturn = Replace(sReturn, "NOVEMBER", ".11.")
          sReturn = Replace(sReturn, "NOV", ".11.")
          sReturn = Replace(sReturn, "DEZEMBER", ".12.")
          sReturn = Replace(sReturn, "DEC", ".12.")
          sReturn = Replace(sReturn, "DEZ", ".12.")

          avDatumsTeile = Split(sReturn, ".")
          If UBound(avDatumsTeile) = 2 Then
            sTag = avDatumsTeile(0)
            sTag = Right("00" & sTag, 2)
            sMonth = avDatumsTeile(1)
            sMonth = Right("00" & sMonth, 2)
            sJahr = avDatumsTeile(2)

            sReturn = sTag & sMonth & sJahr
          End If
        End If

        If MyIsNumeric(sReturn) Then
          ' Six digits are read as DDMMYY with the century from fl_newdate: 050324 becomes
          ' 05.03.2024.
          Select Case Len(sReturn)
            Case 6
              sTag = Left(sReturn, 2)
              sMonth = Mid(sReturn, 3, 2)
              If fl_newdate Then
                sJahr = "20" + Right(sReturn, 2)
              Else
                sJahr = "19" + Right(sReturn, 2)
              End If
            Case 8
              sMonth = Mid(sReturn, 5, 2)
              ' Eight digits: when the fifth and sixth characters are 19 or more, the text is read
              ' as DDMMYYYY, otherwise as YYYYMMDD. Example: 05032024 has 20 there and gives
              ' 05.03.2024; 20240305 has 03 there and gives the same date.
              If sMonth >= "19" Then
                sTag = Left(sReturn, 2)
                sMonth = Mid(sReturn, 3, 2)
                sJahr = Mid(sReturn, 5)
              Else
                sJahr = Left(sReturn, 4)
                sMonth = Mid(sReturn, 5, 2)
                sTag = Mid(sReturn, 7)
              End If
            ' Any other length leaves sTag empty, so the cleaned text is returned.
            Case Else
              sTag = ""
          End Select
        Else
          sTag = ""
        End If

        If sJahr = "3001" Then
          sJahr = "2001"
        End If

        If sTag <> "" Then
          sReturn = sTag & "." & sMonth & "." & sJahr
        Else
          sReturn = sCleaned
        End If

        Return sReturn

      Catch exc As Exception
        If IsNothing(exc.InnerException) Then
          Throw New ApplicationException(exc.Message, exc)
        Else
          Throw New ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
        End If
      End Try

    End Function

    ''' <summary>
    ''' Passes the message to log_debug and swallows any failure, so logging can never stop an
    ''' extraction.
    ''' </summary>
    Public Sub LogMessage(ByVal fname As String, ByVal msg As String)
      Try
        log_debug(fname, msg)
      Catch
      End Try
    End Sub

  End Class
End Namespace
