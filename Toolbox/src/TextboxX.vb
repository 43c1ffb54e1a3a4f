''' <summary>
''' Moves a text box's caret from one occurrence of a text to the next or the previous one, and
''' scrolls it into view with a few lines above it.
''' </summary>
Public Class TextboxX
    Private mTB As TextBox
    Private mFocusAfter As Control
    Private mLinesAbove As Integer

    ''' <param name="FocusAfter">The control that takes the focus after a move; the text box itself when Nothing.</param>
    ''' <param name="LinesAbove">How many lines stay in view above the found text.</param>
    Public Sub New(ByVal TB As TextBox, ByVal FocusAfter As Control, ByVal LinesAbove As Integer)
        mTB = TB
        mFocusAfter = FocusAfter
        mLinesAbove = LinesAbove
    End Sub

    Public Sub ScrollToFindString(ByVal FindString As String, ByVal Up As Boolean)
        Dim Start As Integer = mTB.SelectionStart
        Dim Pos As Integer
        If Up Then
            ' Only an occurrence that begins before the caret counts.
            Pos = If(Start = 0, -1, mTB.Text.LastIndexOf(FindString, Math.Min(Start + FindString.Length - 2, mTB.Text.Length - 1)))
        Else
            Pos = If(Start >= mTB.Text.Length, -1, mTB.Text.IndexOf(FindString, Start + 1))
        End If
        If Pos < 0 Then Return

        ' Scrolling to the end first, then up to the line LinesAbove above the find, leaves those
        ' lines at the top of the box.
        Dim Line As Integer = Math.Max(0, mTB.GetLineFromCharIndex(Pos) - mLinesAbove)
        Commons1.ScrollToEnd(mTB)
        mTB.SelectionStart = mTB.GetFirstCharIndexFromLine(Line)
        mTB.ScrollToCaret()
        mTB.SelectionStart = Pos
        mTB.SelectionLength = 0
        Call If(mFocusAfter, mTB).Focus()
    End Sub
End Class
