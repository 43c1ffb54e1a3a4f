Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The plug-in's commands, which AutoCAD runs.
''' </summary>
Public Class PELREDEX_ConvertRasterImgs_Commands
    ''' <summary>Whether a conversion fits each layout's viewports to the photo first.</summary>
    Public Shared fixviewport As Boolean

    <CommandMethod("CONVERTRASTERIMGS")>
    Public Shared Sub ConvertRasterImgs()
        fixviewport = False
        RasterBatchProcessor.RunConversion()
    End Sub

    <CommandMethod("CONVERTRASTERIMGSFIXVP")>
    Public Shared Sub ConvertRasterImgsFixViewports()
        fixviewport = True
        RasterBatchProcessor.RunConversion()
    End Sub

    <CommandMethod("BATCHCONVERTRASTERIMGS")>
    Public Shared Sub BatchConvertRasterImgs()
        RasterBatchProcessor.SelectDrawings()
    End Sub
End Class
