' A short example of the library: a progress window that Cancel stops, a folder pick, a log saved
' and opened again, and TimeToString.
Imports System.IO
Imports Toolbox

Module ToolboxExample
    Sub Main()
        Dim Progress As New ProgressionBarX(Nothing)
        Progress.DisplayForm.Show()
        For Tick As Integer = 1 To 10
            ' Cancel is read before each step; the DoEvents call in Running lets a click register
            ' between steps.
            If Progress.CancelClicked Then Exit For
            ' Tick * 10 runs the bar from 10 to 100 percent.
            Progress.Running("Step " & Tick & " of 10", Tick * 10)
            Threading.Thread.Sleep(500)
        Next
        Console.WriteLine(If(Progress.CancelClicked, "Cancelled", "Done"))
        Progress.Close()

        Dim Folder As String = Commons1.OokiiBrowseFolder(Path.GetTempPath())
        Console.WriteLine("Folder: " & Folder)

        Dim Logs As New LogTexts
        ' Add returns the new entry, so content can be chained onto it.
        Logs.Add("Step 1", "done").AddContent("first line", True)
        Dim Second As LogText = Logs.Add("Step 2", "warning", True)
        Second.AddContent("one")
        Second.AddSectionBreak()
        Second.AddContent("two")
        ' An empty Folder falls back to the temp folder.
        Dim FilePath As String = Path.Combine(If(Folder = "", Path.GetTempPath(), Folder), "example-log.txt")
        Logs.SaveAs(FilePath)
        Dim Opened As New LogTexts
        Opened.OpenFrom(FilePath)
        Console.WriteLine("Saved to and opened from " & FilePath & ":")
        For i As Integer = 0 To Opened.Count - 1
            ' Content is printed straight after the status, as it begins with its own line break
            ' when it has any.
            Console.WriteLine(Opened(i).Title & " (" & Opened(i).Status & ")" & Opened(i).Content)
        Next

        Console.WriteLine("3725 seconds: " & Commons1.TimeToString(3725))
    End Sub
End Module
