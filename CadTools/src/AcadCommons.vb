Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Global.PELREDEX_AutoCAD
    ''' <summary>
    ''' Toolbox's helpers, and the active drawing's document, editor and database.
    ''' </summary>
    Public Class Commons1
        Inherits Toolbox.Commons1

        Public Shared Function ThisDocument() As Document
            Return Application.DocumentManager.MdiActiveDocument
        End Function

        Public Shared Function ThisEditor() As Editor
            Return ThisDocument().Editor
        End Function

        Public Shared Function ThisDatabase() As Database
            Return ThisDocument().Database
        End Function

        ''' <summary>A new transaction on db; on the active drawing's database where db is Nothing.</summary>
        Public Shared Function NewTrans(ByVal db As Database) As Transaction
            Return If(db, ThisDatabase()).TransactionManager.StartTransaction()
        End Function
    End Class

    ''' <summary>
    ''' A drawing's database with the transaction that its tables are opened through.
    ''' </summary>
    Public Class AcadDrawing
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Transaction As Transaction

        Public Sub New(ByVal db As Database, ByVal trans As Transaction)
            Database = db
            Transaction = trans
        End Sub

        Public Function Layouts(ByVal mode As OpenMode) As DBDictionary
            Return Transaction.GetObject(Database.LayoutDictionaryId, mode)
        End Function

        Public Function Blocks(ByVal mode As OpenMode) As BlockTable
            Return Transaction.GetObject(Database.BlockTableId, mode)
        End Function

        Public Function CurSpace(ByVal mode As OpenMode) As BlockTableRecord
            Return Transaction.GetObject(Database.CurrentSpaceId, mode)
        End Function

        Public Function Layers(ByVal mode As OpenMode) As LayerTable
            Return Transaction.GetObject(Database.LayerTableId, mode)
        End Function
    End Class
End Namespace
