Imports System.Windows.Forms
Imports BRAROZO.X4D.SPAP
Imports BRAROZO.ALRITO.SPAP

''' <summary>The four screens, opened as the package opens them (under Xvfb).</summary>
<Collection("Screens")>
Public Class ScreenTests

    ''' <summary>Once the modal window of type T is up, Act works it as the user would.</summary>
    Private Shared Sub WhenShown(Of T As Form)(ByVal Act As Action(Of T))
        ' WhenShown must be called before the code that opens the dialog. ShowDialog blocks the
        ' test, and this Windows Forms timer still ticks inside the dialog's message loop on the
        ' same thread.
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  Dim Found = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                  ' A form can be in OpenForms before it is visible, so the 50 ms
                                  ' poll waits for Visible before Act touches it.
                                  If Found Is Nothing OrElse Not Found.Visible Then Return
                                  ' The timer is stopped before Act, so Act runs only once, even
                                  ' if the form stays open afterwards.
                                  Tick.Stop()
                                  Act(Found)
                              End Sub
        Tick.Start()
    End Sub

    <Fact>
    Public Sub SupportWindowOpensAndHides()
        BehindTheCheck.App()
        AccPayGlobals.gBooster.ShowSupportDialog()
        ' Single requires exactly one support form to be open. ShowSupportDialog returns without
        ' blocking, so the test goes on right away.
        Dim Support = Application.OpenForms.OfType(Of FrmSupport)().Single()
        Assert.True(Support.Visible)
        AccPayGlobals.gBooster.HideSupportDialog()
        ' Hiding keeps the same form object, which is now no longer visible.
        Assert.False(Support.Visible)
    End Sub

    <Fact>
    Public Sub BoosterCommandWindowHandsBackWhatTheUserTyped()
        BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim Values As CFrmREData = Nothing
        ' The handler is registered before ShowSimpleDialog blocks. It types the formula and
        ' presses OK, which ends the dialog.
        WhenShown(Of FrmBoost)(Sub(F)
                                   Assert.Equal("Berechnung", F.Text)
                                   F.TextBoxInstruction1.Text = "@NetAmount1@*2"
                                   F.BtnOk.PerformClick()
                               End Sub)
        ' Each dialog text is fetched through GetErrorPattern with index 0, and the first one
        ' becomes the window title that the handler checks. The typed formula comes back in
        ' Values.
        Assert.True(B.ShowSimpleDialog(Values, B.GetErrorPattern(0, "Berechnung"), B.GetErrorPattern(0, "Formel"), Nothing, B.GetErrorPattern(0, "Punkt vor Strich"), B.GetErrorPattern(0, "Ok"), B.GetErrorPattern(0, "Abbruch")))
        Assert.Equal("@NetAmount1@*2", Values.FrmValueRE1)
    End Sub

    <Fact>
    Public Sub RegExpWindowOpensOnTheFieldText()
        BehindTheCheck.App()
        Dim Rid = NewRid("InvoiceNumber", "RE-2024-0815")
        Dim Seen As String = Nothing
        WhenShown(Of FrmRegExp)(Sub(F)
                                    ' Content is read before closing, to show that the window
                                    ' opened on the field's text.
                                    Seen = F.Content
                                    F.Close()
                                End Sub)
        ' Closing the window without any action still returns a non-null result.
        Assert.NotNull(AccPayGlobals.gBooster.ShowREDialog(Rid, Rid.Regions("InvoiceNumber").ToField(), Nothing))
        Assert.Equal("RE-2024-0815", Seen)
    End Sub

    <Fact>
    Public Sub RegExpWindowMatchesTheFieldTextTakesASubexpressionAndCalculates()
        BehindTheCheck.App()
        Dim Rid = NewRid("InvoiceNumber", "DE89370400440532013000")
        Dim Seen As New List(Of String)
        WhenShown(Of FrmRegExp)(Sub(F)
                                    F.TxtRE.Text = "DE[0-9]{20}"
                                    F.BtnMatch.PerformClick()
                                    Seen.Add(F.TxtResult.Text)
                                    F.TxtRE.Text = "AT[0-9]{18}"
                                    F.BtnMatch.PerformClick()
                                    Seen.Add(F.TxtResult.Text)
                                    ' a group left open: the window tells why the CAT library refused it
                                    F.TxtRE.Text = "DE([0-9]{20}"
                                    F.BtnMatch.PerformClick()
                                    Seen.Add(F.TxtResult.Text)
                                    ' the account number: the last ten digits, subexpression 2
                                    F.TxtRE.Text = "DE[0-9]{2}([0-9]{8})([0-9]{10})~2"
                                    F.BtnSubRE3.PerformClick()
                                    Seen.Add(F.TxtResult.Text)
                                    ' The calculate button evaluates 3*4 and shows Calculated: 12.
                                    F.TxtRE.Text = "3*4"
                                    F.BtnCalculate.PerformClick()
                                    Seen.Add(F.TxtResult.Text)
                                    F.Close()
                                End Sub)
        AccPayGlobals.gBooster.ShowREDialog(Rid, Rid.Regions("InvoiceNumber").ToField(), Nothing)
        ' The library's error text varies, so the third result is matched by pattern and then
        ' removed, leaving four results to compare exactly.
        Assert.Matches("^No Match: gCatInterp Error: \S.* re=XBooster RegExp=DE\(\[0-9\]\{20\}$", Seen(2))
        Seen.RemoveAt(2)
        Assert.Equal({"Matched: DE89370400440532013000", "No Match: ", "SubRE: 0532013000", "Calculated: 12"}, Seen)
    End Sub

    <Fact>
    Public Sub NoteWindowTellsWhichButtonWasPressed()
        ' FrmNote is created directly here, and Using disposes it after ShowDialog returns.
        Using Note As New SPCore.FrmNote
            Note.FormTitel = "Hinweis"
            Note.FormInformation = "Dokument auf Wiedervorlage"
            Note.FormButtonOk = "Ok"
            Note.FormButtonCancel = "Abbruch"
            ' Pressing Cancel ends the dialog with FormResult False, and the FormTitel value
            ' becomes the window text.
            WhenShown(Of SPCore.FrmNote)(Sub(F) F.BtnCancel.PerformClick())
            Note.ShowDialog()
            Assert.False(Note.FormResult)
            Assert.Equal("Hinweis", Note.Text)
        End Using
    End Sub

End Class
