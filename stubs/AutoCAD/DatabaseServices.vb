' Stand-in for AutoCAD's .NET API, which no registry serves: only the members that the plug-in,
' its host example and its tests call, doing the plain thing on an in-memory drawing. No DWG file
' is read or written.
Imports Autodesk.AutoCAD.Geometry

Namespace DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum XrefStatus
        NotAnXref
    End Enum

    ''' <summary>Points at an object of a drawing; the null id points at none.</summary>
    Public Structure ObjectId
        Public Shared ReadOnly Null As New ObjectId()
        Friend ReadOnly Target As DBObject

        Friend Sub New(ByVal target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property

        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator

        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator
    End Structure

    ''' <summary>Its For Each yields each id as an Object.</summary>
    Public Class ObjectIdCollection
        Inherits CollectionBase

        Public Sub Add(ByVal id As ObjectId)
            List.Add(id)
        End Sub
    End Class

    Public Class DBObject
        Public Property Database As Database
        Public ReadOnly Property IsErased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                ' Every object here has a non-null id that names it, even before it is added to a
                ' drawing; in AutoCAD such an object's ObjectId is Null.
                Return New ObjectId(Me)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        ''' <summary>Objects are always open for write here.</summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub [Erase]()
            _IsErased = True
        End Sub

        Friend Function Copy() As DBObject
            Return CType(MemberwiseClone(), DBObject)
        End Function
    End Class

    Public Class Entity
        Inherits DBObject
        Public Property Layer As String = "0"
        Public Property BlockId As ObjectId
        ''' <summary>Not AutoCAD's: the extents that the drawing gives this entity, Nothing where it has none.</summary>
        Public Property Extents As Extents3d?

        Public Property LayerId As ObjectId
            Get
                Return CType(Database.LayerTableId.Target, LayerTable)(Layer)
            End Get
            Set(ByVal value As ObjectId)
                Layer = CType(value.Target, LayerTableRecord).Name
            End Set
        End Property

        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                If Not Extents.HasValue Then Throw New Runtime.Exception("eInvalidExtents")
                Return Extents.Value
            End Get
        End Property
    End Class

    Public Class BlockReference
        Inherits Entity
        Public Property BlockTableRecord As ObjectId
        Public Property BlockTransform As Matrix3d = Matrix3d.Displacement(New Vector3d(0, 0, 0))

        ''' <summary>The extents of the definition's entities that have any, moved by BlockTransform.</summary>
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim result As Extents3d? = Nothing
                For Each id As ObjectId In CType(BlockTableRecord.Target, BlockTableRecord)
                    Dim ent As Entity = CType(id.Target, Entity)
                    ' Contained entities count only through their Extents value, so a nested block
                    ' reference adds nothing here, while AutoCAD takes in the nested block's
                    ' contents.
                    If ent.Extents.HasValue Then
                        Dim ext As Extents3d = ent.Extents.Value
                        If result.HasValue Then ext.AddExtents(result.Value)
                        result = ext
                    End If
                Next
                If Not result.HasValue Then Throw New Runtime.Exception("eInvalidExtents")
                Dim moved As Extents3d = result.Value
                moved.TransformBy(BlockTransform)
                Return moved
            End Get
        End Property
    End Class

    Public Class RasterImage
        Inherits Entity
        Public Property ImageDefId As ObjectId
        Public Property Rotation As Double
        Public Property Scale As New Vector3d(1, 1, 1)
        Public Property Orientation As New CoordinateSystem3d
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Public Class RasterImageDef
        Inherits DBObject
        Public Property ActiveFileName As String

        ''' <summary>No drawing here holds raster images, as none is read from a DWG file: it has no image dictionary.</summary>
        Public Shared Function GetImageDictionary(ByVal database As Database) As ObjectId
            Return ObjectId.Null
        End Function

        ''' <summary>No image is held in memory here, so there is nothing to unload.</summary>
        Public Sub Unload(ByVal modifyDatabase As Boolean)
        End Sub
    End Class

    Public Class Ole2Frame
        Inherits Entity
        Public Property WcsWidth As Double
        Public Property WcsHeight As Double
        Public Property Position3d As Rectangle3d
    End Class

    Public Class Viewport
        Inherits Entity
        Public Property CenterPoint As Point3d
        Public Property Width As Double
        Public Property Height As Double
        Public Property CustomScale As Double = 1
        Public Property ViewCenter As Point2d
    End Class

    Public Class Layout
        Inherits DBObject
        Public Property LayoutName As String
        Public Property BlockTableRecordId As ObjectId
        ''' <summary>Not AutoCAD's: the viewports that the drawing lists for this layout, its own paper-space viewport first.</summary>
        Public ReadOnly Property Viewports As New ObjectIdCollection

        Public Function GetViewports() As ObjectIdCollection
            Return Viewports
        End Function
    End Class

    ''' <summary>The ids that a table or a block holds, in the order they were added, erased ones left out.</summary>
    Public MustInherit Class IdContainer
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Protected ReadOnly Ids As New List(Of ObjectId)

        Protected Function Append(ByVal obj As DBObject) As ObjectId
            obj.Database = Database
            Ids.Add(obj.ObjectId)
            Return obj.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Ids.Where(Function(id) Not id.Target.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockTableRecord
        Inherits IdContainer
        Public Property Name As String
        Public Property XrefStatus As XrefStatus = XrefStatus.NotAnXref

        Public Function AppendEntity(ByVal ent As Entity) As ObjectId
            ' Nothing checks whether the entity already belongs to a block; AutoCAD refuses that
            ' case with eAlreadyInDb.
            ent.BlockId = ObjectId
            Return Append(ent)
        End Function
    End Class

    Public Class BlockTable
        Inherits IdContainer

        Public Function Add(ByVal record As BlockTableRecord) As ObjectId
            ' Names are not checked here, so two records may share one name; AutoCAD rejects a
            ' duplicate name.
            Return Append(record)
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits DBObject
        Public Property Name As String
        Public Property IsLocked As Boolean
    End Class

    Public Class LayerTable
        Inherits IdContainer

        Public Function Add(ByVal record As LayerTableRecord) As ObjectId
            ' As with blocks, a duplicate layer name is accepted here.
            Return Append(record)
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As ObjectId
            Get
                For Each id As ObjectId In Me
                    If String.Equals(CType(id.Target, LayerTableRecord).Name, name, StringComparison.OrdinalIgnoreCase) Then Return id
                Next
                Throw New Runtime.Exception("eKeyNotFound")
            End Get
        End Property
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Property Value As ObjectId

        Friend Sub New(ByVal value As ObjectId)
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>Named entries, in the order of their names without regard to case.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable(Of DBDictionaryEntry)
        Private ReadOnly Entries As New SortedDictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Public Function SetAt(ByVal key As String, ByVal obj As DBObject) As ObjectId
            obj.Database = Database
            Entries(key) = obj.ObjectId
            Return obj.ObjectId
        End Function

        Public Sub Remove(ByVal id As ObjectId)
            Entries.Remove(Entries.First(Function(entry) entry.Value = id).Key)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DBDictionaryEntry) Implements IEnumerable(Of DBDictionaryEntry).GetEnumerator
            Return Entries.Select(Function(entry) New DBDictionaryEntry(entry.Value)).ToList().GetEnumerator()
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class IdPair
        Public ReadOnly Property Value As ObjectId

        Friend Sub New(ByVal value As ObjectId)
            Me.Value = value
        End Sub
    End Class

    Public Class IdMapping
        Friend ReadOnly Pairs As New Dictionary(Of DBObject, IdPair)

        Default Public ReadOnly Property Item(ByVal key As ObjectId) As IdPair
            Get
                Return Pairs(key.Target)
            End Get
        End Property
    End Class

    ''' <summary>Objects are changed in place: Commit keeps what was done, and so does leaving without it.</summary>
    Public Class Transaction
        Implements IDisposable

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            If id.Target Is Nothing Then Throw New Runtime.Exception("eNullObjectId")
            Return id.Target
        End Function

        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    ''' <summary>A new drawing: model space, the layer "0" and the Model layout.</summary>
    Public Class Database
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property LayoutDictionaryId As ObjectId
        Public Property CurrentSpaceId As ObjectId

        Public Sub New()
            Dim blocks As New BlockTable With {.Database = Me}
            Dim layers As New LayerTable With {.Database = Me}
            Dim layouts As New DBDictionary With {.Database = Me}
            BlockTableId = blocks.ObjectId
            LayerTableId = layers.ObjectId
            LayoutDictionaryId = layouts.ObjectId
            ' Unlike a default AutoCAD drawing, this one has no paper-space block and no paper
            ' layout.
            CurrentSpaceId = blocks.Add(New BlockTableRecord With {.Name = "*Model_Space"})
            layers.Add(New LayerTableRecord With {.Name = "0"})
            layouts.SetAt("Model", New Layout With {.LayoutName = "Model", .BlockTableRecordId = CurrentSpaceId})
        End Sub

        ''' <summary>Copies each object into the block ownerId and maps each id to its copy's.</summary>
        Public Sub DeepCloneObjects(ByVal ids As ObjectIdCollection, ByVal ownerId As ObjectId, ByVal mapping As IdMapping, ByVal deferTranslation As Boolean)
            ' deferTranslation is ignored here and each copy is a member-wise clone, so ids the
            ' copy holds still point at the original's targets; AutoCAD translates them unless
            ' translation is deferred.
            For Each id As ObjectId In ids
                Dim copy As Entity = CType(id.Target.Copy(), Entity)
                mapping.Pairs(id.Target) = New IdPair(CType(ownerId.Target, BlockTableRecord).AppendEntity(copy))
            Next
        End Sub
    End Class
End Namespace
