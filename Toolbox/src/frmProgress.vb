''' <summary>
''' Form whose Cancel button sets the public CancelClicked flag and then closes, for other code to
''' read.
''' </summary>
Friend Class frmProgress
    Public CancelClicked As Boolean

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        CancelClicked = True
        Me.Close()
    End Sub

    Private Sub frmProgress_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
