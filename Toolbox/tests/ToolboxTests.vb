Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Toolbox
Imports Xunit

' The window tests share one message loop, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ToolboxTests
    <Fact>
    Public Sub TimeToStringShowsHoursMinutesAndSeconds()
        ' 3725 is 3600 + 2 × 60 + 5. A leading zero unit is dropped (60 has no hours, 59 has no
        ' minutes), but zero seconds after minutes stay. "" in the literal is one quote mark.
        Assert.Equal("1h2'5""", Commons1.TimeToString(3725))
        Assert.Equal("1'0""", Commons1.TimeToString(60))
        Assert.Equal("59""", Commons1.TimeToString(59))
    End Sub

    <Fact>
    Public Sub LogEntriesKeepTheirContentAndSectionBreaks()
        Dim Logs As New LogTexts
        Dim LT As LogText = Logs.Add("Drawing 1", "done", True)
        LT.AddContent("first")
        LT.AddSectionBreak()
        LT.AddContent("second", True)

        Assert.Equal(1, Logs.Count)
        Assert.Same(LT, Logs(0))
        Assert.True(Logs(0).Headlined)
        ' Content begins with a line break before each added text, and the section-break marker
        ' sits between the two texts.
        Assert.StartsWith(vbNewLine & "first" & vbNewLine, LT.Content)
        Assert.Contains(Commons1.LogTextSectionBreak, LT.Content)
        ' AddContent with True stamps " | " and today's date before the new line of text.
        Assert.EndsWith(" | " & DateString & vbNewLine & "second", LT.Content)
    End Sub

    <Fact>
    Public Sub SaveAsAndOpenFromRoundTripAndAppend()
        Dim FilePath As String = Path.GetTempFileName()
        Dim First As New LogTexts
        First.Add("a", "ok", True).AddContent("line 1" & vbNewLine & "line 2")
        First(0).AddSectionBreak()
        Dim Second As New LogTexts
        Second.Add("b")

        First.SaveAs(FilePath)
        First.SaveAs(FilePath)
        Second.SaveAs(FilePath, True)
        Dim Opened As New LogTexts
        Opened.OpenFrom(FilePath)

        ' The second plain SaveAs replaced the file; the appended entry follows it.
        Assert.Equal(2, Opened.Count)
        Assert.Equal({"a", "ok", "True"}, {Opened(0).Title, Opened(0).Status, CStr(Opened(0).Headlined)})
        Assert.Equal(First(0).Content, Opened(0).Content)
        ' An entry added with only a title reads back with an empty status, not headlined, and
        ' with no content.
        Assert.Equal({"b", "", "False", ""}, {Opened(1).Title, Opened(1).Status, CStr(Opened(1).Headlined), Opened(1).Content})
        File.Delete(FilePath)
    End Sub

    <Fact>
    Public Sub ActivationCheckRefusesWithoutTheKey()
        ' After activation with a string that is not the key, DisplayForm gives no form, Show
        ' leaves the title "Logs", and CombineImage gives no image.
        Commons1.Activate("not the key")
        Dim Logs As New LogTexts
        Logs.Add("a")

        Assert.Null(Logs.DisplayForm("Title", True))
        Logs.Show()
        Assert.Equal("Logs", Logs.Title)
        Assert.Null(Commons1.CombineImage(New Bitmap(2, 2), New Bitmap(2, 2)))
    End Sub

    <Fact>
    Public Sub ProgressWindowShowsProgressAndTakesCancel()
        Dim Progress As New ProgressionBarX(Nothing)
        Dim Window As Form = Progress.DisplayForm
        Window.Show()
        ' Less than a second has passed since the window was made, so the elapsed time reads 0".
        Progress.Running("Drawing 2 of 4", 37)

        Assert.Equal("Drawing 2 of 4", Window.Controls("lbDesc").Text)
        Assert.Equal(37, CType(Window.Controls("ProgressBar"), ProgressBar).Value)
        Assert.Equal("0""", Window.Controls("lbTime").Text)
        Assert.False(Progress.CancelClicked)

        ' PerformClick sets the flag that CancelClicked reads and leaves the window not visible.
        CType(Window.Controls("cmdCancel"), Button).PerformClick()
        Assert.True(Progress.CancelClicked)
        Assert.False(Window.Visible)
    End Sub

    <Fact>
    Public Sub TextboxXMovesUpAndDownBetweenSectionBreaks()
        Dim TB As New TextBox With {.Multiline = True}
        TB.Text = "one" & Commons1.LogTextSectionBreak & "two" & Commons1.LogTextSectionBreak & "three"
        Dim First As Integer = TB.Text.IndexOf(Commons1.LogTextSectionBreak)
        Dim Second As Integer = TB.Text.LastIndexOf(Commons1.LogTextSectionBreak)
        Dim TBX As New TextboxX(TB, Nothing, 3)

        ' The caret starts at 0. Going forward, IndexOf from 1 finds First, then from First + 1
        ' finds Second, then finds nothing after Second, so the caret stays at Second.
        TBX.ScrollToFindString(Commons1.LogTextSectionBreak, False)
        Assert.Equal(First, TB.SelectionStart)
        TBX.ScrollToFindString(Commons1.LogTextSectionBreak, False)
        Assert.Equal(Second, TB.SelectionStart)
        TBX.ScrollToFindString(Commons1.LogTextSectionBreak, False)
        Assert.Equal(Second, TB.SelectionStart)
        ' Going backward from Second searches only up to Second + length - 2, which is too short
        ' for the occurrence at Second, so First is found; before First there is none.
        TBX.ScrollToFindString(Commons1.LogTextSectionBreak, True)
        Assert.Equal(First, TB.SelectionStart)
        TBX.ScrollToFindString(Commons1.LogTextSectionBreak, True)
        Assert.Equal(First, TB.SelectionStart)
    End Sub

    <Fact>
    Public Sub ScrollToEndPutsTheCaretAfterTheText()
        Dim TB As New TextBox With {.Multiline = True, .Text = "a" & vbNewLine & "b"}
        ' "a", CR LF, "b" is 4 characters, so the caret lands at 4.
        Commons1.ScrollToEnd(TB)
        Assert.Equal(TB.Text.Length, TB.SelectionStart)
    End Sub

    <Fact>
    Public Sub NoticeBubbleFillsAndReusesTheIcon()
        Dim Icon As NotifyIcon = Nothing
        ' Icon starts as Nothing and afterwards holds the shown icon, so the call creates the icon
        ' and fills the variable passed to it.
        Dim Shown As NotifyIcon = Commons1.ShowInfoNoticeBubble("Title", "Message", 0, Icon)

        Assert.Same(Icon, Shown)
        Assert.Equal({"Title", "Message"}, {Shown.BalloonTipTitle, Shown.BalloonTipText})
        Assert.True(Shown.Visible)
        ' A second call with a filled variable reuses that icon and updates its title.
        Assert.Same(Icon, Commons1.ShowInfoNoticeBubble("Again", "Text", 1000, Icon))
        Assert.Equal("Again", Icon.BalloonTipTitle)
        Icon.Dispose()
    End Sub
End Class
