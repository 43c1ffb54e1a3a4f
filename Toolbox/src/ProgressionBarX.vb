''' <summary>
''' A progress window (frmProgress) that a caller updates while it works.
''' </summary>
Public Class ProgressionBarX
    Private mForm As New frmProgress
    Private mStart As Date = Now

    ''' <param name="Owner">The form that the window is placed over; the screen's centre when Nothing.</param>
    Public Sub New(ByVal Owner As Form)
        Dim Area As Rectangle = If(Owner Is Nothing, Screen.PrimaryScreen.WorkingArea, Owner.Bounds)
        mForm.Location = New Point(Area.Left + (Area.Width - mForm.Width) \ 2, Area.Top + (Area.Height - mForm.Height) \ 2)
    End Sub

    Public ReadOnly Property DisplayForm() As Form
        Get
            Return mForm
        End Get
    End Property

    Public ReadOnly Property CancelClicked() As Boolean
        Get
            Return mForm.CancelClicked
        End Get
    End Property

    Public Sub Running(ByVal Text As String, ByVal Percent As Integer)
        mForm.lbDesc.Text = Text
        mForm.ProgressBar.Value = Percent
        mForm.lbTime.Text = Commons1.TimeToString(CInt((Now - mStart).TotalSeconds))
        ' Lets the window paint and take a click on Cancel while the caller goes on working.
        Application.DoEvents()
    End Sub

    Public Sub Close()
        mForm.Close()
    End Sub
End Class
