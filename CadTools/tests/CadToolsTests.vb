Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports CadTools
Imports PELREDEX_AutoCAD
Imports Xunit

' The plug-in keeps its state and the active drawing in shared fields, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CadToolsTests
    ''' <summary>
    ''' A flat box at z = 0, made from its lower-left and upper-right corners.
    ''' </summary>
    Private Shared Function Box(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Extents3d
        Return New Extents3d(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0))
    End Function

    ''' <summary>
    ''' The record joins the block table before its entities do, so in the stub each entity takes
    ''' the drawing's Database as it is appended.
    ''' </summary>
    Private Shared Function AddBlock(ByVal Drawing As AcadDrawing, ByVal Name As String, ParamArray Entities() As Entity) As BlockTableRecord
        Dim Block As New BlockTableRecord With {.Name = Name}
        Drawing.Blocks(OpenMode.ForWrite).Add(Block)
        For Each Ent As Entity In Entities
            Block.AppendEntity(Ent)
        Next
        Return Block
    End Function

    ''' <summary>
    ''' Viewports are listed in exactly the order passed, so a test can put another block's viewport
    ''' first.
    ''' </summary>
    Private Shared Function AddLayout(ByVal Drawing As AcadDrawing, ByVal Name As String, ByVal Block As BlockTableRecord, ParamArray Viewports() As Viewport) As Layout
        Dim Layout As New Layout With {.LayoutName = Name, .BlockTableRecordId = Block.ObjectId}
        Drawing.Layouts(OpenMode.ForWrite).SetAt(Name, Layout)
        For Each Vp As Viewport In Viewports
            Layout.Viewports.Add(Vp.ObjectId)
        Next
        Return Layout
    End Function

    ''' <summary>
    ''' A fresh empty document, which the stub makes the active one, so no test sees another's
    ''' objects.
    ''' </summary>
    Private Shared Function NewDrawing() As AcadDrawing
        Dim Db As Database = DocumentCollectionExtension.Add(Application.DocumentManager, "").Database
        Return New AcadDrawing(Db, Commons1.NewTrans(Db))
    End Function

    <Fact>
    Public Sub LayerExtentsMatchWithoutCaseAndMoveWithTheBlock()
        Dim Drawing As AcadDrawing = NewDrawing()
        Dim Photo As BlockTableRecord = AddBlock(Drawing, "Photo",
            New Entity With {.Layer = "Frame", .Extents = Box(0, 0, 10, 5)},
            New Entity With {.Layer = "FRAME-2", .Extents = Box(-2, 1, 4, 8)},
            New Entity With {.Layer = "frame"},
            New Entity With {.Layer = "Other", .Extents = Box(0, 0, 500, 500)})
        Dim Ref As New BlockReference With {.BlockTableRecord = Photo.ObjectId, .BlockTransform = Matrix3d.Displacement(New Vector3d(100, 50, 0))}

        ' Only the first three layers match, without regard to case. "frame" has no extents, so
        ' the union is (-2,0)-(10,8), which the displacement (100,50) moves to (98,50)-(110,58).
        ' The "Other" box would raise MaxPoint to (600,550).
        Dim Ext As Extents3d? = CadHelpers.GetLayerExtents(Ref, Drawing, "fRAME*")
        Assert.Equal(New Point3d(98, 50, 0), Ext.Value.MinPoint)
        Assert.Equal(New Point3d(110, 58, 0), Ext.Value.MaxPoint)
        ' A pattern that matches no layer gives no value rather than an empty box.
        Assert.False(CadHelpers.GetLayerExtents(Ref, Drawing, "none*").HasValue)
    End Sub

    <Fact>
    Public Sub LayoutViewportsLeaveOutTheLayoutsOwnAndOtherLayouts()
        Dim Drawing As AcadDrawing = NewDrawing()
        Dim Own As New Viewport, Inner As New Viewport, Foreign As New Viewport
        AddBlock(Drawing, "*Paper_Space0", Foreign)
        ' Foreign lies in "*Paper_Space0" though it is listed first; Own is the first viewport of
        ' the layout's own block.
        Dim Layout As Layout = AddLayout(Drawing, "Layout1", AddBlock(Drawing, "*Paper_Space", Own, Inner), Foreign, Own, Inner)

        Assert.Equal({Inner}, CadHelpers.GetLayoutViewports(Layout, Drawing))
    End Sub

    <Fact>
    Public Sub MidpointHalvesEachCoordinate()
        Assert.Equal(New Point3d(2, 1, -3), CadHelpers.GetMidpoint(New Point3d(0, 0, 0), New Point3d(4, 2, -6)))
    End Sub

    <Fact>
    Public Sub FlushLogWritesEachLineOnceThenEmptiesTheLog()
        NewDrawing()
        Dim Out As New StringWriter
        Console.SetOut(Out)
        ' Drains what earlier tests left in the shared log, then clears the capture.
        CadHelpers.FlushLog()
        Out.GetStringBuilder().Clear()

        CadHelpers.LogMessage("one")
        CadHelpers.AppendMessages(New List(Of String) From {"two", "three"})
        CadHelpers.FlushLog()
        CadHelpers.FlushLog()
        ' Each message follows a line break, with none at the end; the second FlushLog writes
        ' nothing, so the first one emptied the log.
        Assert.Equal(vbCrLf & "one" & vbCrLf & "two" & vbCrLf & "three", Out.ToString())
    End Sub

    ''' <summary>
    ''' A layout whose photo frame spans (10,0)-(150,120) and whose viewport is centred at (100,50),
    ''' 200 wide, 100 high, at scale 0.5. The photo's layer names are hidden texts, empty here, so
    ''' the frame is on the layer of that name.
    ''' </summary>
    Private Shared Function DrawingWithPhoto() As Viewport
        Dim Drawing As AcadDrawing = NewDrawing()
        Dim Photo As BlockTableRecord = AddBlock(Drawing, "Photo", New Entity With {.Layer = "", .Extents = Box(10, 0, 150, 120)})
        Dim Vp As New Viewport With {.CenterPoint = New Point3d(100, 50, 0), .Width = 200, .Height = 100, .CustomScale = 0.5}
        ' The plain viewport is added first, so it is Paper.First(); the photo reference has zero
        ' displacement, which leaves the frame at (10,0)-(150,120).
        Dim Paper As BlockTableRecord = AddBlock(Drawing, "*Paper_Space", New Viewport, Vp, New BlockReference With {.BlockTableRecord = Photo.ObjectId})
        ' The layout lists its own viewport ahead of Vp, in the order that the stub's
        ' Layout.Viewports describes.
        AddLayout(Drawing, "Layout1", Paper, CType(Drawing.Transaction.GetObject(Paper.First(), OpenMode.ForRead), Viewport), Vp)
        Drawing.Transaction.Commit()
        Return Vp
    End Function

    Private Shared Sub RunCommand(ByVal Name As String)
        ' Calls the one shared, parameterless method whose CommandMethod global name is Name;
        ' Single fails if none or several match.
        GetType(PELREDEX_ConvertRasterImgs_Commands).GetMethods().Single(Function(M) M.GetCustomAttribute(Of CommandMethodAttribute)()?.GlobalName = Name).Invoke(Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub ConvertRasterImgsLeavesTheViewports()
        Dim Vp As Viewport = DrawingWithPhoto()
        RunCommand("CONVERTRASTERIMGS")

        ' The plain command leaves the shared fixviewport flag False, and the viewport's centre
        ' and size as they were.
        Assert.False(PELREDEX_ConvertRasterImgs_Commands.fixviewport)
        Assert.Equal({100, 50, 200, 100}, {Vp.CenterPoint.X, Vp.CenterPoint.Y, Vp.Width, Vp.Height})
    End Sub

    <Fact>
    Public Sub ConvertRasterImgsFixVpFitsTheViewportsToThePhoto()
        ' Vp spans (0,0)-(200,100), its centre (100,50) plus or minus half of 200 and of 100; the
        ' fit keeps its overlap with the frame.
        Dim Vp As Viewport = DrawingWithPhoto()
        RunCommand("CONVERTRASTERIMGSFIXVP")

        ' Clipped to (10,0)-(150,100); the centre moved by -20 in paper space, -40 in the model.
        Assert.Equal({80, 50, 140, 100}, {Vp.CenterPoint.X, Vp.CenterPoint.Y, Vp.Width, Vp.Height})
        ' The view centre starts at (0,0); -20 divided by the scale 0.5 gives -40, and the scale
        ' is unchanged.
        Assert.Equal({-40, 0, 0.5}, {Vp.ViewCenter.X, Vp.ViewCenter.Y, Vp.CustomScale})
    End Sub
End Class
