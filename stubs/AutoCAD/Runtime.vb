' Stand-in for AutoCAD's .NET API, which no registry serves: only the members that the plug-in,
' its host example and its tests call, doing the plain thing on an in-memory drawing.
Namespace Runtime
    ''' <summary>The exception that AutoCAD's API throws.</summary>
    Public Class Exception
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>Marks a method that AutoCAD runs as the command GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace
