' Stand-in for the Ookii.Dialogs package, which no registry serves: only the members that Toolbox
' calls, handed on to WinForms' FolderBrowserDialog.
Imports System.Windows.Forms

Public Class VistaFolderBrowserDialog
    Public Property SelectedPath As String = ""

    Public Function ShowDialog() As DialogResult
        Using Dialog As New FolderBrowserDialog With {.SelectedPath = SelectedPath}
            ShowDialog = Dialog.ShowDialog()
            SelectedPath = Dialog.SelectedPath
        End Using
    End Function
End Class
