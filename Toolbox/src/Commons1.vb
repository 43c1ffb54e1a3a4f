' Gathers shared helpers for WinForms code: a folder picker, a tray balloon notice, text box
' scrolling, overlaying one image on another and formatting a count of seconds, plus a log
' collection (LogTexts) of LogText entries that can be shown in frmLogTexts and written to or read
' from a text file. A shared activation flag set by Activate gates CombineImage,
' LogTexts.DisplayForm and LogTexts.Show, which return Nothing or do nothing until it is set.
' LogText content is built from newline-prefixed pieces and section-break lines, and the break
' text is also what the log form's up and down buttons search for.
Imports Ookii.Dialogs

Public Class Commons1
#Region "Activation"
    ''' <summary>
    ''' Process-wide flag that starts False and is only set to True by Activate; nothing here clears
    ''' it.
    ''' </summary>
    Friend Shared IamActivated As Boolean

    ''' <summary>
    ''' Sets the flag only on an exact match; a wrong password leaves any earlier activation in
    ''' place.
    ''' </summary>
    Public Shared Sub Activate(ByVal Password As String)
        If Password = "ACTIVATION_PASSWORD_PLACEHOLDER" Then IamActivated = True
    End Sub

#End Region

#Region "Dialogs and helpers"
    Public Shared Function OokiiBrowseFolder(ByVal presetPath As String) As String
        Dim OokiiFSD As New VistaFolderBrowserDialog
        ' A preset path the dialog rejects is ignored, leaving its default start folder.
        Try : OokiiFSD.SelectedPath = presetPath : Catch : End Try
        If OokiiFSD.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return OokiiFSD.SelectedPath
        Else
            ' Cancel or close yields an empty string rather than Nothing, so callers test for "".
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reuses the NotifyIcon passed ByRef when one is given, otherwise creates one and hands it
    ''' back through both ni and the return value, so repeated notices can share one tray icon. A
    ''' timeout of 0 shows the icon without a balloon. The icon stays visible afterwards; nothing
    ''' here hides or disposes it.
    ''' </summary>
    Public Shared Function ShowInfoNoticeBubble(ByVal Title As String, ByVal Message As String, Optional ByVal TimeOutInMilliSec As Integer = 3000, Optional ByRef ni As NotifyIcon = Nothing) As NotifyIcon
        If ni Is Nothing Then ni = New NotifyIcon
        ni.Icon = Drawing.SystemIcons.Information
        ni.BalloonTipIcon = ToolTipIcon.Info
        ni.BalloonTipTitle = Title
        ni.BalloonTipText = Message
        ni.Visible = True
        If TimeOutInMilliSec <> 0 Then ni.ShowBalloonTip(TimeOutInMilliSec)
        Return ni
    End Function

    Public Shared Sub ScrollToEnd(ByVal TB As System.Windows.Forms.TextBox)
        ' Moving the caret to the end before ScrollToCaret is what brings the last line into view.
        TB.SelectionStart = TB.Text.Length
        TB.ScrollToCaret()
    End Sub

    Public Shared Function CombineImage(ByVal Image1 As Image, ByVal Image2 As Image) As Image
        ' Before activation this returns Nothing and leaves both images untouched.
        If IamActivated = False Then : Return Nothing
        Else
            Dim BM As Bitmap
            Dim BM1 As Bitmap
            ' Image1 must be a Bitmap; BM refers to that same object, so Image1 itself is painted
            ' over and returned.
            BM = Image1
            BM1 = Image2
            ' Walks Image1's size; where Image2 is smaller, GetPixel throws for out-of-range
            ' coordinates and the catch skips that pixel, so only the overlapping area changes.
            For i As Integer = 0 To Image1.Width - 1
                For j As Integer = 0 To Image1.Height - 1
                    Try
                        Dim Px As Color = BM1.GetPixel(i, j)
                        ' Only fully transparent overlay pixels keep the base colour; any other
                        ' alpha replaces the base pixel outright, with no blending.
                        If Px.A <> 0 Then BM.SetPixel(i, j, Px)
                    Catch ex As Exception : End Try
                Next
            Next
            Return BM
        End If
    End Function

    ''' <summary>
    ''' Splits the total into hours, minutes and seconds, e.g. 3725 gives hr 1, leaves 125, then mn
    ''' 2 and 5 seconds, producing 1h2'5".
    ''' </summary>
    Public Shared Function TimeToString(ByVal seconds As Integer) As String
        Dim sReturn As String = ""
        Dim hr As Integer = seconds \ 3600
        seconds = seconds - (hr * 3600)
        Dim mn As Integer = seconds \ 60
        seconds = seconds - mn * 60
        sReturn = seconds & """"
        ' Minutes appear only when nonzero or when hours are shown: 125 gives 2'5" and 45 gives
        ' 45".
        If hr > 0 Then
            sReturn = hr & "h" & mn & "'" & sReturn
        ElseIf mn > 0 Then
            sReturn = mn & "'" & sReturn
        End If
        Return sReturn
    End Function

#End Region

#Region "Log texts"
    ''' <summary>
    ''' Marks section boundaries inside log content; frmLogTexts scrolls between occurrences of this
    ''' exact text.
    ''' </summary>
    Public Const LogTextSectionBreak As String = vbNewLine & "--------------------------" & vbNewLine
#End Region

End Class

Public Class LogTexts
    Public Title As String = "Logs"
    ''' <summary>
    ''' A VB Collection, so its indexes start at 1.
    ''' </summary>
    Private mCol As New Collection
    Private mColHeader1 As String
    Private mColHeader2 As String

    ''' <summary>
    ''' An empty first header makes DisplayForm hide the list's column headers.
    ''' </summary>
    Public Sub New(Optional ByVal ColHeader1 As String = "Logs", Optional ByVal ColHeader2 As String = "Status")
        mColHeader1 = ColHeader1
        mColHeader2 = ColHeader2
    End Sub

    ''' <summary>
    ''' Headlined entries are drawn bold on beige in the log form's list; Content starts as Nothing.
    ''' </summary>
    Public Function Add(ByVal iTitle As String, Optional ByVal iStatus As String = "", Optional ByVal Headlined As Boolean = False) As LogText
        Dim LT As New LogText(iTitle, iStatus)
        LT.Headlined = Headlined
        mCol.Add(LT)
        Return LT
    End Function

    Public Function Count() As Integer
        Return mCol.Count
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As LogText
        Get
            ' Converts the zero-based index callers use to the Collection's one-based one, so 0
            ' reads the first entry.
            Return mCol.Item(index + 1)
        End Get
    End Property

    ''' <summary>
    ''' Builds the form without showing it; the caller shows and disposes it. A non-empty NewTitle
    ''' also replaces Title for later calls.
    ''' </summary>
    Public Function DisplayForm(Optional ByVal NewTitle As String = "", Optional ByVal EnableSaveAs As Boolean = False) As System.Windows.Forms.Form
        If Commons1.IamActivated = False Then : Return Nothing
        Else
            Dim LF As New frmLogTexts
            If NewTitle <> "" Then Title = NewTitle
            LF.Text = Title
            If mColHeader1 = "" Then
                LF.lvLogs.HeaderStyle = ColumnHeaderStyle.None
            Else
                LF.lvLogs.Columns(0).Text = mColHeader1
                LF.lvLogs.Columns(1).Text = mColHeader2
            End If
            LF.Init(Me, EnableSaveAs)
            Return LF
        End If
    End Function

    Public Sub Show(Optional ByVal NewTitle As String = "", Optional ByVal EnableSaveAs As Boolean = False)
        ' Checked here too because DisplayForm returns Nothing before activation, which the Using
        ' block could not show.
        If Commons1.IamActivated = False Then Return
        Using LF As Form = DisplayForm(NewTitle, EnableSaveAs)
            LF.ShowDialog()
        End Using
    End Sub

    Public Sub SaveAs(ByVal FilePath As String, Optional ByVal Append As Boolean = False)
        ' Each entry takes a line for its title, its status and its headline flag, then one for the
        ' length of its content and the content itself, so line breaks in it read back unchanged.
        Using SW As New IO.StreamWriter(FilePath, Append)
            For Each LT As LogText In mCol
                ' An entry with Nothing content is written as length 0 followed by an empty line.
                Dim Content As String = If(LT.Content, "")
                SW.WriteLine(LT.Title)
                SW.WriteLine(LT.Status)
                SW.WriteLine(LT.Headlined)
                SW.WriteLine(Content.Length)
                SW.WriteLine(Content)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Appends the file's entries to those already held rather than replacing them.
    ''' </summary>
    Public Sub OpenFrom(ByVal FilePath As String)
        Using SR As New IO.StreamReader(FilePath)
            Do Until SR.EndOfStream
                ' Arguments are evaluated left to right, so title, status and the True/False
                ' headline line are read in the order SaveAs wrote them.
                Dim LT As LogText = Add(SR.ReadLine, SR.ReadLine, CBool(SR.ReadLine))
                ' The upper bound is length minus 1, so length 0 gives an empty array; ReadBlock
                ' then reads exactly that many characters, line breaks included, e.g. a, line
                ' break, b stored as 4 reads all 4.
                Dim Content(CInt(SR.ReadLine) - 1) As Char
                SR.ReadBlock(Content, 0, Content.Length)
                LT.Content = New String(Content)
                ' Consumes the line break WriteLine put after the content, so the next read starts
                ' at the following entry's title.
                SR.ReadLine()
            Loop
        End Using
    End Sub
End Class

Public Class LogText
    Public Title As String
    Public Status As String
    Public Headlined As Boolean

    Friend Sub New(ByVal iTitle As String, Optional ByVal iStatus As String = "")
        Title = iTitle
        Status = iStatus
    End Sub

    Private mContent As String
    Public Property Content() As String
        Get
            Return mContent
        End Get
        Set(ByVal value As String)
            mContent = value
        End Set
    End Property

    Public Sub AddSectionBreak()
        ' The break text itself begins and ends with a line break, so this leaves a blank line
        ' before the dashes.
        mContent += vbNewLine & Commons1.LogTextSectionBreak
    End Sub

    Public Sub AddContent(ByVal NewText As String, Optional ByVal AddTime As Boolean = False)
        ' The time stamp goes on its own line ahead of the text; every piece, the first included,
        ' begins with a line break.
        If AddTime Then mContent += vbNewLine & TimeOfDay.ToShortTimeString & " | " & DateString
        mContent += vbNewLine & NewText
    End Sub
End Class
