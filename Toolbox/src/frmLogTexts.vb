''' <summary>
''' Shows a LogTexts collection. With zero or one entry the list is hidden and the text box and
''' scroll buttons shift left into its place; a single entry shows its column captions, title and
''' status above a section break, then its content. With more entries each becomes a list row,
''' headlined ones bold on beige, and selecting a row loads its content, with the first row selected
''' at start. Init must run before display, since the handlers use the LogTexts and TextboxX it
''' stores. Up and down ask TextboxX to find the section-break text; Save writes through
''' LogTexts.SaveAs.
''' </summary>
Friend Class frmLogTexts
    Private mLogTexts As LogTexts
    Private mTBX As TextboxX

    Public Sub Init(ByVal iLogTexts As LogTexts, Optional ByVal EnableSaveAs As Boolean = False)
        mLogTexts = iLogTexts
        cmdSave.Visible = EnableSaveAs
        cmdTxUp.Visible = True
        cmdTxDown.Visible = True
        txLog.Text = ""
        mTBX = New TextboxX(txLog, Nothing, 3)
        If mLogTexts.Count <= 1 Then
            lvLogs.Visible = False
            cmdTxUp.Left = lvLogs.Left
            cmdTxDown.Left = lvLogs.Left + (cmdTxUp.Width * 1.2)
            cmdTxDown.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            cmdTxUp.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            txLog.Width = txLog.Width + txLog.Left - lvLogs.Left
            txLog.Left = lvLogs.Left
            txLog.Anchor = txLog.Anchor Or AnchorStyles.Left
            If mLogTexts.Count = 1 Then
                Dim Rec As LogText = mLogTexts.Item(0)
                If Rec.Title <> "" Then txLog.Text = lvLogs.Columns(0).Text & ":" & Rec.Title & vbNewLine & lvLogs.Columns(1).Text & ":" & Rec.Status & Commons1.LogTextSectionBreak
                txLog.Text += Rec.Content
            End If
        Else
            For i As Integer = 0 To mLogTexts.Count - 1
                Dim Rec As LogText = mLogTexts.Item(i)
                Dim itm As ListViewItem = lvLogs.Items.Add(Rec.Title)
                itm.SubItems.Add(Rec.Status)
                If Rec.Headlined Then
                    itm.BackColor = Color.Beige
                    itm.Font = New Font(itm.Font, FontStyle.Bold)
                End If
            Next

            'select first line
            lvLogs.Items(0).Selected = True
            lvLogs_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub lvLogs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvLogs.SelectedIndexChanged
        If lvLogs.SelectedItems.Count = 0 Then Return
        Dim itm As ListViewItem = lvLogs.SelectedItems(0)
        Dim Rec As LogText = mLogTexts.Item(itm.Index)
        txLog.Text = Rec.Content
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdTxDown_Click(sender As System.Object, e As System.EventArgs) Handles cmdTxDown.Click
        mTBX.ScrollToFindString(Commons1.LogTextSectionBreak, False)
    End Sub

    Private Sub cmdTxUp_Click(sender As System.Object, e As System.EventArgs) Handles cmdTxUp.Click
        mTBX.ScrollToFindString(Commons1.LogTextSectionBreak, True)
    End Sub

    Private Sub lvLogs_SizeChanged(sender As System.Object, e As System.EventArgs) Handles lvLogs.SizeChanged
        lvLogs.Columns(0).Width = (lvLogs.Width - 30) * 0.75
        lvLogs.Columns(1).Width = (lvLogs.Width - 30) * 0.25
    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        Using SFD As New SaveFileDialog
            If SFD.ShowDialog(Me) = DialogResult.OK Then mLogTexts.SaveAs(SFD.FileName)
        End Using
    End Sub
End Class
