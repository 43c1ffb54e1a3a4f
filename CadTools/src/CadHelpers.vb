' Holds helpers for AutoCAD command code: layer-filtered block extents, midpoints, a layout's
' viewports, and buffered messages. LogMessage and AppendMessages add to two module-level lists.
' FlushLog writes the buffered lines to the command line, shows any warnings in a message box, and
' then empties both lists.
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports PELREDEX_AutoCAD
Imports PELREDEX_AutoCAD.Commons1

Module CadHelpers
    ''' <summary>
    ''' Holds every buffered message until FlushLog runs. It is created on first use, together with
    ''' warningLines.
    ''' </summary>
    Private logLines As List(Of String)
    ''' <summary>
    ''' Holds only the messages logged with isWarning set. These are also in logLines.
    ''' </summary>
    Private warningLines As List(Of String)

    Sub ShowProductMessage(ByVal message)
        System.Windows.Forms.MessageBox.Show(message, My.Application.Info.ProductName)
    End Sub

    ''' <summary>
    ''' Joins the extents of the block definition's entities whose layer matches layerPattern, then
    ''' maps the box into the reference's space. Returns Nothing when no entity matches.
    ''' </summary>
    Function GetLayerExtents(ByVal blockRef As BlockReference, ByVal drawing As AcadDrawing, ByVal layerPattern As String) As Extents3d?
        Dim blockDef As BlockTableRecord = drawing.Transaction.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead)
        Dim extents As Extents3d? = Nothing

        ' Both sides are lowercased, so the Like match ignores case. For example, "dim*" matches
        ' layer "DIM-TEXT".
        layerPattern = layerPattern.ToLower

        For Each entityId In blockDef
            Dim ent As Entity = drawing.Transaction.GetObject(entityId, OpenMode.ForRead)

            ' An entity whose extents throw an AutoCAD exception is skipped and leaves the union
            ' unchanged.
            Try
                If ent.Layer.ToLower Like layerPattern Then
                    Dim entExtents = ent.GeometricExtents
                    If extents.HasValue Then
                        entExtents.AddExtents(extents.Value)
                        extents = entExtents
                    Else
                        extents = entExtents
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try

        Next

        If extents.HasValue Then
            Dim entExtents As Extents3d = extents.Value
            ' The union is built in block-definition coordinates. BlockTransform moves it into the
            ' space of the reference.
            entExtents.TransformBy(blockRef.BlockTransform)
            extents = entExtents
        End If

        Return extents
    End Function

    ''' <summary>
    ''' Averages each coordinate. For example, (0,0,0) and (2,4,6) give (1,2,3).
    ''' </summary>
    Function GetMidpoint(ByVal first As Point3d, ByVal second As Point3d) As Point3d
        Return New Point3d(first.X * 0.5 + second.X * 0.5, first.Y * 0.5 + second.Y * 0.5, first.Z * 0.5 + second.Z * 0.5)
    End Function

    Sub LogMessages(ByVal messages As List(Of String))
        For Each message As String In messages
            WriteToEditor(message)
        Next
    End Sub

    ''' <summary>
    ''' Creates both lists if needed. The message always goes to logLines, and it also goes to
    ''' warningLines when flagged.
    ''' </summary>
    Sub LogMessage(ByVal message As String, Optional isWarning As Boolean = False)
        If logLines Is Nothing Then
            logLines = New List(Of String)
        End If

        If warningLines Is Nothing Then
            warningLines = New List(Of String)
        End If

        logLines.Add(message)

        If isWarning Then
            warningLines.Add(message)
        End If
    End Sub

    ''' <summary>
    ''' Adds the lines to logLines only, so they never appear in the warning box.
    ''' </summary>
    Sub AppendMessages(ByVal messages As List(Of String))
        If logLines Is Nothing Then
            logLines = New List(Of String)
        End If

        If warningLines Is Nothing Then
            warningLines = New List(Of String)
        End If

        For Each message As String In messages
            logLines.Add(message)
        Next
    End Sub

    Sub FlushLog()
        If logLines IsNot Nothing Then
            LogMessages(logLines)
            logLines.Clear()

            ' Both lists are always created together, so warningLines is set whenever logLines is.
            If warningLines.Count > 0 Then
                Dim text As New StringBuilder
                text.Append(Localization.RasterImageCropTexts.WarnAutoCADPerfMode1001)
                For Each warning As String In warningLines
                    text.Append(vbCrLf & warning)
                Next
                Dim warningText = text.ToString

                ShowProductMessage(warningText)
                ThisEditor().WriteMessage(vbCrLf & Localization.RasterImageCropTexts.WarnAutoCADPerfMode2006 & warningText)
            End If
            warningLines.Clear()
        End If
    End Sub

    Sub WriteToEditor(Optional ByVal message As String = "")
        ThisEditor().WriteMessage(vbCrLf & message)
    End Sub

    Function GetLayoutViewports(ByVal paperLayout As Layout, ByVal drawing As AcadDrawing) As List(Of Viewport)
        Dim trans As Transaction = drawing.Transaction
        Dim vp As Viewport = Nothing
        Dim firstFound As Boolean = False
        Dim result As List(Of Viewport) = New List(Of Viewport)

        Try
            For Each obj In paperLayout.GetViewports
                Dim id As ObjectId
                If obj Is Nothing Then
                    id = Nothing
                Else
                    id = obj
                End If

                vp = trans.GetObject(id, OpenMode.ForRead)

                ' Only viewports owned by this layout's block count. The first one found is passed
                ' over, and only the rest are returned.
                If vp.BlockId = paperLayout.BlockTableRecordId Then
                    If firstFound Then
                        result.Add(vp)
                    Else
                        firstFound = True
                    End If
                End If
                vp = Nothing
            Next
        Catch ex As Exception

        End Try

        Return result

    End Function
End Module
