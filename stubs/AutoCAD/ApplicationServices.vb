' Stand-in for AutoCAD's .NET API, which no registry serves: only the members that the plug-in,
' its host example and its tests call. Drawings live in memory; the command line is standard output.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EditorInput
    Public Class Editor
        Public Sub WriteMessage(ByVal message As String)
            Console.Write(message)
        End Sub

        ''' <summary>Nothing is drawn here, so there is nothing to regenerate.</summary>
        Public Sub Regen()
        End Sub
    End Class
End Namespace

Namespace ApplicationServices
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared Sub ShowModelessDialog(ByVal form As Form)
            form.Show()
        End Sub
    End Class

    Namespace Core
        Public NotInheritable Class Application
            Public Shared ReadOnly Property DocumentManager As New DocumentCollection
            ''' <summary>Not AutoCAD's: the text that drawings queued for the command line, which the host runs after the current command.</summary>
            Public Shared ReadOnly Property CommandLine As New Queue(Of String)
            Private Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"CLAYER", "0"}}

            Public Shared Function GetSystemVariable(ByVal name As String) As Object
                If Not Variables.ContainsKey(name) Then Throw New Runtime.Exception("eInvalidInput")
                Return Variables(name)
            End Function

            Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
                GetSystemVariable(name)
                Variables(name) = value
            End Sub
        End Class
    End Namespace

    Public Class DocumentCollection
        Implements IEnumerable(Of Document)
        Friend ReadOnly Documents As New List(Of Document)
        Public Property MdiActiveDocument As Document

        Public ReadOnly Property Count As Integer
            Get
                Return Documents.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Document) Implements IEnumerable(Of Document).GetEnumerator
            Return Documents.ToList().GetEnumerator()
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Function Open(ByVal document As Document) As Document
            Documents.Add(document)
            MdiActiveDocument = document
            Return document
        End Function
    End Class

    Public NotInheritable Class DocumentCollectionExtension
        ''' <summary>The file must be there; the drawing it opens is empty, as no DWG is read here.</summary>
        Public Shared Function Open(ByVal documents As DocumentCollection, ByVal fileName As String, ByVal forReadOnly As Boolean) As Document
            If Not IO.File.Exists(fileName) Then Throw New Runtime.Exception("eFileNotFound")
            Return documents.Open(New Document(fileName))
        End Function

        Public Shared Function Add(ByVal documents As DocumentCollection, ByVal templateFileName As String) As Document
            Return documents.Open(New Document("Drawing" & (documents.Count + 1) & ".dwg"))
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Editor As New EditorInput.Editor
        Public ReadOnly Property Database As New Database

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        ''' <summary>Closes the drawing; no DWG is written here.</summary>
        Public Sub CloseAndSave(ByVal fileName As String)
            Dim documents As DocumentCollection = Core.Application.DocumentManager
            documents.Documents.Remove(Me)
            If documents.MdiActiveDocument Is Me Then documents.MdiActiveDocument = documents.Documents.LastOrDefault()
        End Sub

        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            If activate Then Core.Application.DocumentManager.MdiActiveDocument = Me
            Core.Application.CommandLine.Enqueue(command)
        End Sub
    End Class
End Namespace
