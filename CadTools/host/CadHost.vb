' Does AutoCAD's part for the plug-in, on the stand-in in stubs/AutoCAD, and no more: loads the
' plug-in's commands, opens a new drawing, runs each command name typed at "Command: ", then what
' the drawing queued for the command line, until the input ends.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Module CadHost
    Private ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

    Sub Main()
        For Each Method As MethodInfo In GetType(CadTools.PELREDEX_ConvertRasterImgs_Commands).Assembly.GetTypes().SelectMany(Function(T) T.GetMethods())
            Dim Command As CommandMethodAttribute = Method.GetCustomAttribute(Of CommandMethodAttribute)()
            If Command IsNot Nothing Then Commands(Command.GlobalName) = Method
        Next
        DocumentCollectionExtension.Add(Application.DocumentManager, "acad.dwt")

        Do
            Console.Write(vbLf & "Command: ")
            Dim Line As String = Console.ReadLine()
            If Line Is Nothing Then Exit Do
            RunCommands(Line)
            Do While Core.Application.CommandLine.Count > 0
                RunCommands(Core.Application.CommandLine.Dequeue())
            Loop
        Loop
    End Sub

    ''' <summary>A space or a line break ends each command name, as on AutoCAD's command line.</summary>
    Private Sub RunCommands(ByVal Text As String)
        For Each Name As String In Text.Split({" "c, vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
            If Not Commands.ContainsKey(Name) Then
                Console.Write(vbLf & "Unknown command """ & Name.ToUpper() & """.  Press F1 for help.")
                Continue For
            End If
            Try
                Commands(Name).Invoke(Nothing, Nothing)
            Catch Ex As TargetInvocationException
                Console.Write(vbLf & Ex.InnerException.ToString())
            End Try
        Next
    End Sub
End Module
