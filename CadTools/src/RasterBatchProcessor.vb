' Turns raster images in the active drawing, or in each drawing of a chosen batch, into OLE frames
' that take the rasters' places, and can first shrink layout viewports to a layer's extents. Each
' step ends by queuing a command string with SendStringToExecute, and the shared currentBatch
' instance carries progress from one call to the next. SelectDrawings and OpenNextDrawing step
' through the file list, and RunConversion picks a step from rasterDefIndex and oleIds.
' ProcessNextRasterDef puts one definition's image on the clipboard, and CaptureInsertedOle
' records the newest entity in the current space when it is an OLE frame. rasterDefIds,
' rasterRefGroups and oleIds stay parallel by index, and ReplaceRastersWithOle reads them to clone
' each captured frame over its references.
Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports PELREDEX_AutoCAD
Imports Toolbox
Imports Autodesk.AutoCAD.EditorInput
Imports ResourceStrings

Class RasterBatchProcessor
	''' <summary>
	''' Single live instance shared by every step; it survives between queued commands and is set to
	''' Nothing when a run or batch ends.
	''' </summary>
	Shared currentBatch As RasterBatchProcessor
	''' <summary>
	''' Ordered layer names used by FixViewports: the first one that gives extents on the chosen
	''' block reference wins.
	''' </summary>
	Private Shared layerNames As List(Of String) = New List(Of String)

	''' <summary>
	''' Index of the next file in drawingFiles to open; zero means no batch is underway, so a run
	''' covers only the active drawing.
	''' </summary>
	Private drawingIndex As Integer
	Private drawingFiles As List(Of String) = New List(Of String)
	Private progressBar As Toolbox.ProgressionBarX = New ProgressionBarX(Nothing)
	''' <summary>
	''' True when the current drawing was already open before the batch reached it, so
	''' OpenNextDrawing does not close and save it afterwards.
	''' </summary>
	Private documentWasOpen As Boolean = False
	''' <summary>
	''' Definitions to process, and a definition may appear more than once; entry i pairs with
	''' rasterRefGroups(i) and oleIds(i).
	''' </summary>
	Private rasterDefIds As List(Of ObjectId) = New List(Of ObjectId)
	Private rasterRefGroups As List(Of List(Of ObjectId)) = New List(Of List(Of ObjectId))
	Private oleIds As List(Of ObjectId) = New List(Of ObjectId)()

	''' <summary>
	''' Position of the next entry in rasterDefIds; zero means no conversion is in progress.
	''' </summary>
	Private rasterDefIndex As Integer

	Public Sub New()
	End Sub

''' <summary>
''' Clears only the three parallel lists; rasterDefIndex and drawingIndex are left for the callers
''' to manage.
''' </summary>
Public Sub ResetState()
	rasterDefIds = New List(Of ObjectId)()
	rasterRefGroups = New List(Of List(Of ObjectId))()
	oleIds = New List(Of ObjectId)()
End Sub

Public Shared Sub SelectDrawings()

	If currentBatch Is Nothing Then
		currentBatch = New RasterBatchProcessor()
	End If


	' A non-zero index means this call re-enters a running batch, so it moves on to the next file
	' instead of asking again.
	If currentBatch.drawingIndex > 0 Then
		OpenNextDrawing()
		Exit Sub
	End If

	Dim ofd As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()

	Activate(StringTable.GetText14())


	ofd.Title = StringTable.GetText27()

	ofd.Filter = StringTable.GetText28()


	ofd.FilterIndex = 0

	' When the saved folder equals this string-table value, the dialog starts in the active
	' document's folder.
	If My.Settings.OpenDwgsPath = StringTable.GetText21() Then
		ofd.InitialDirectory = System.IO.Path.GetDirectoryName(ThisDocument.Name)
	Else
		' If assigning the saved folder raises, the active document's folder is used instead.
		Try
			ofd.InitialDirectory = My.Settings.OpenDwgsPath
		Catch ex As Exception
			ofd.InitialDirectory = System.IO.Path.GetDirectoryName(ThisDocument.Name)
		End Try
	End If
	ofd.RestoreDirectory = False
	ofd.Multiselect = True
	If (ofd.ShowDialog = System.Windows.Forms.DialogResult.OK) Then


		' Only the first selected file's folder is remembered for the next dialog.
		My.Settings.OpenDwgsPath = System.IO.Path.GetDirectoryName(ofd.FileNames(0))
		My.Settings.Save()

		' A fresh instance drops any state left from an earlier run before the new file list is
		' loaded.
		currentBatch = New RasterBatchProcessor()

		currentBatch.drawingFiles.AddRange(ofd.FileNames)

		OpenNextDrawing()
	Else
		ThisEditor.WriteMessage(StringTable.GetText29())
	End If
End Sub


#Region "Convert Raster Image to OLE"
Public Shared Sub OpenNextDrawing()
	' The progress dialog is shown once, on the first file of the batch.
	If currentBatch.drawingIndex = 0 Then
		currentBatch.progressBar.DisplayForm.Text = StringTable.GetText30()
		Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(currentBatch.progressBar.DisplayForm)
	End If

	Try

		' When a system variable named in the string table holds a particular value, it is logged
		' with the document name and reset before work continues.
		If Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(StringTable.GetText31()) = StringTable.GetText32() Then
			CadHelpers.LogMessage(StringTable.GetText33() + ThisDocument().Name, True)
			Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable(StringTable.GetText31(), StringTable.GetText21())
		End If


		' Saves and closes the previous file only if the batch opened it itself and another
		' document stays open.
		If currentBatch.drawingIndex > 0 And currentBatch.documentWasOpen = False AndAlso Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count > 1 Then
			ThisDocument.CloseAndSave(currentBatch.drawingFiles(currentBatch.drawingIndex - 1))
		End If


		' On cancel the index jumps past the end, so the lookup below raises and the handler ends
		' the batch; the same happens after the last file.
		If currentBatch.progressBar.CancelClicked Then
			currentBatch.drawingIndex = currentBatch.drawingFiles.Count
		End If

		Dim name_drawing As String = currentBatch.drawingFiles(currentBatch.drawingIndex)


		Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
		currentBatch.documentWasOpen = False
		' Marks the file as already open when a document with the same name exists, so it is
		' reused rather than opened again.
		For Each acDoc In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager

			If (acDoc.Name = name_drawing) Then
				currentBatch.documentWasOpen = True
				Exit For
			End If
		Next

		If Not (currentBatch.documentWasOpen) Then
			Try
				' Opens the file for writing (not read-only); a failed open leaves acDoc as
				' Nothing and the file is skipped.
				acDoc = Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager, name_drawing, False)
			Catch ex As Exception
				acDoc = Nothing
			End Try

		End If

		' Percent is the midpoint of this file's share: index 1 of 4 gives (1 + 0.5) / 4 × 100 =
		' 37.5, truncated to 37.
		currentBatch.progressBar.Running(name_drawing + StringTable.GetText34() + (currentBatch.drawingIndex + 1).ToString + StringTable.GetText35() + currentBatch.drawingFiles.Count.ToString(), CInt(Fix(((currentBatch.drawingIndex + 0.5) / currentBatch.drawingFiles.Count) * 100)))
		If (acDoc Is Nothing) Then
			' Skipping sets documentWasOpen so the next call does not try to close and save the
			' file that failed to open.
			currentBatch.drawingIndex += 1
			currentBatch.documentWasOpen = True
			OpenNextDrawing()
		Else
			CadHelpers.LogMessage(StringTable.GetText36() + acDoc.Name, False)
			' The document is made active before the command string is queued, so the command runs
			' in that drawing.
			Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = acDoc

			acDoc.SendStringToExecute(StringTable.GetText37(), True, False, True)

			currentBatch.drawingIndex += 1
		End If


	Catch ex As System.Exception
		' The handler is also how a finished batch ends: the progress form closes, the batch is
		' cleared and the log is flushed.
		If currentBatch.progressBar.CancelClicked Then
			ThisEditor.WriteMessage(StringTable.GetText29())
		Else
			ThisEditor.WriteMessage(StringTable.GetText38())
		End If
		currentBatch.progressBar.Close()

		currentBatch = Nothing
		CadHelpers.FlushLog()

	End Try

End Sub

Public Shared Sub RunConversion()
	If currentBatch Is Nothing Then
		currentBatch = New RasterBatchProcessor()
	End If

	' Mid-conversion, oleIds holds at least rasterDefIndex entries once the current definition has
	' an entry, so the next definition starts; otherwise an OLE frame has just been inserted and
	' must be captured first.
	If currentBatch.rasterDefIndex > 0 Then
		If currentBatch.oleIds.Count >= currentBatch.rasterDefIndex Then
			ProcessNextRasterDef()
		Else
			CaptureInsertedOle()
		End If

		Exit Sub
	End If

	Activate(StringTable.GetText14())
	layerNames = New List(Of String)()
	layerNames.Add(StringTable.GetText39())
	layerNames.Add(StringTable.GetText40())

	' Viewport resizing runs only when the fixviewport flag is set, in its own transaction that is
	' committed before rasters are collected.
	If PELREDEX_ConvertRasterImgs_Commands.fixviewport Then
		Dim trans As Transaction = NewTrans(Nothing)
		Using trans
			Dim acad As AcadDrawing = New AcadDrawing(ThisDatabase(), trans)
			CadHelpers.LogMessage(StringTable.GetText41(), False)
			CadHelpers.LogMessage(StringTable.GetText42(), False)
			CadHelpers.LogMessage(StringTable.GetText43(), False)

			For Each ly As String In layerNames
				CadHelpers.LogMessage(ly, False)
			Next

			FixViewports(acad)
			trans.Commit()
		End Using
		CadHelpers.LogMessage(StringTable.GetText21(), False)
		CadHelpers.LogMessage(StringTable.GetText44(), False)
	End If
	CollectRasterImages()

End Sub

''' <summary>
''' For each layout but the one whose name matches the string-table value, takes the widest block
''' reference and shrinks every viewport on that layout to the extents of the first layerNames entry
''' found in it.
''' </summary>
Private Shared Sub FixViewports(ByVal ad As AcadDrawing)

	Dim width As Double
	Dim height As Double

	Dim lo As Layout
	Dim trans As Transaction = ad.Transaction
	Dim messages As List(Of String) = New List(Of String)()

	For Each kvp As DBDictionaryEntry In ad.Layouts(OpenMode.ForRead)
		Dim id As ObjectId = kvp.Value
		lo = DirectCast(trans.GetObject(id, OpenMode.ForRead), Layout)

		If (lo.LayoutName <> StringTable.GetText45()) Then
			Dim viewports As List(Of Viewport) = CadHelpers.GetLayoutViewports(lo, ad)
			Dim btr As BlockTableRecord
			Dim br As BlockReference
			Dim photo As BlockReference = Nothing
			btr = DirectCast(trans.GetObject(lo.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord)


			For Each objid As ObjectId In btr
				br = TryCast(trans.GetObject(objid, OpenMode.ForRead), BlockReference)
				If Not (br Is Nothing) Then

					Try
						Dim boundary As Extents3d = br.GeometricExtents
						Dim wid As Double = boundary.MaxPoint.X - boundary.MinPoint.X

						' The first reference seen is always taken, then replaced only by a wider
						' one; references whose extents raise are skipped.
						If photo Is Nothing OrElse width < wid Then
							photo = br
							width = wid
						End If

					Catch ex As Autodesk.AutoCAD.Runtime.Exception
					End Try
				End If
			Next
			If Not (photo Is Nothing) Then

				Dim ext As Extents3d

				Dim layerExtents As Extents3d?

				For Each name As String In layerNames
					layerExtents = CadHelpers.GetLayerExtents(photo, ad, name)
					If layerExtents.HasValue Then
						Exit For
					End If
				Next
				' With no layer extents the viewport list is emptied, so that layout's viewports
				' stay as they are.
				If Not (layerExtents.HasValue) Then
					viewports.Clear()
				Else
					ext = layerExtents.Value
				End If

				For Each outerViewport As Viewport In viewports



					' Viewport corners in paper space come from the center plus or minus half the
					' size, then each side is clamped to the layer extents.
					Dim min As New Point3d(outerViewport.CenterPoint.X - (outerViewport.Width / 2), outerViewport.CenterPoint.Y - (outerViewport.Height / 2), 0)
					Dim max As New Point3d(outerViewport.CenterPoint.X + (outerViewport.Width / 2), outerViewport.CenterPoint.Y + (outerViewport.Height / 2), 0)

					If max.X > ext.MaxPoint.X Then
						max = New Point3d(ext.MaxPoint.X, max.Y, 0)
					End If
					If max.Y > ext.MaxPoint.Y Then
						max = New Point3d(max.X, ext.MaxPoint.Y, 0)
					End If
					If min.X < ext.MinPoint.X Then
						min = New Point3d(ext.MinPoint.X, min.Y, 0)
					End If
					If min.Y < ext.MinPoint.Y Then
						min = New Point3d(min.X, ext.MinPoint.Y, 0)
					End If

					Try
						outerViewport.UpgradeOpen()

						Dim center As Point3d = CadHelpers.GetMidpoint(max, min)
						Dim curViewCenter As Point2d

						' The paper-space shift of the center is divided by CustomScale and added
						' to ViewCenter, so the model content stays where it was on the sheet.
						' Example: center (100,100), size 200×100, extents max X 150 → max
						' (150,150), new center (75,100), shift −25; at scale 0.5 the view center
						' moves −50.
						Dim dif As Vector3d = outerViewport.CenterPoint.GetVectorTo(center)
						Dim curScale As Double = outerViewport.CustomScale
						dif = dif.MultiplyBy((1 / outerViewport.CustomScale))
						curViewCenter = outerViewport.ViewCenter.Add(New Vector2d(dif.X, dif.Y))

						outerViewport.CenterPoint = center

						height = max.Y - min.Y
						width = max.X - min.X

						outerViewport.Height = height
						outerViewport.Width = width

						outerViewport.ViewCenter = curViewCenter
						' The scale read before resizing is written back after the size and view
						' center change.
						outerViewport.CustomScale = curScale


					Catch ex As Autodesk.AutoCAD.Runtime.Exception

						' Failures are gathered and reported together after all layouts, showing
						' the height and width that were being applied.
						messages.Add(StringTable.GetText46() + height.ToString() + StringTable.GetText47() + width.ToString() + StringTable.GetText48() + ex.Message)

					End Try

				Next
			End If
		End If

	Next


	If (messages.Count > 0) Then
		CadHelpers.AppendMessages(messages)
	End If
End Sub

''' <summary>
''' Builds the parallel lists for the active drawing, then starts per-definition processing or, when
''' there is nothing to do, queues the command that continues the batch.
''' </summary>
Private Shared Sub CollectRasterImages()
	Dim trans As Transaction = NewTrans(Nothing)
	Using trans
		currentBatch.ResetState()
		currentBatch.rasterDefIndex = 0

		Dim dictId As ObjectId = RasterImageDef.GetImageDictionary(ThisDatabase)
		If dictId = ObjectId.Null Then
			ThisEditor.WriteMessage(StringTable.GetText49())
			GoTo cleanup
		End If
		Dim rid As DBDictionary = TryCast(trans.GetObject(dictId, OpenMode.ForRead), DBDictionary)
		For Each de As DBDictionaryEntry In rid
			' Only definitions whose image file exists on disk are kept, since the file is later
			' loaded from that path.
			Dim ri As RasterImageDef = TryCast(trans.GetObject(de.Value, OpenMode.ForWrite), RasterImageDef)
			If Not (ri Is Nothing) AndAlso System.IO.File.Exists(ri.ActiveFileName) Then
				'Add the raster image def whose file exists
				currentBatch.rasterDefIds.Add(ri.ObjectId)
			End If
		Next
		' Now we stop here if we dont have any raster images to work with. 
		If (currentBatch.rasterDefIds.Count > 0) Then

			'Get their position & information.
			Dim acad As AcadDrawing = New AcadDrawing(ThisDatabase, trans)
			'Create List which will hold the raster images we need
			Dim blockRecord As BlockTableRecord
			' Collects raster references from every block record that is not an xref and whose
			' name lacks the string-table prefix.
			Dim blkRasterRefColl As List(Of RasterImage) = New List(Of RasterImage)()
			For Each blk As ObjectId In acad.Blocks(OpenMode.ForRead)
				'open current blocks
				blockRecord = DirectCast(trans.GetObject(blk, OpenMode.ForRead), BlockTableRecord)
				'make sure our current block record isn't an XRef
				If Not blockRecord.Name.StartsWith(StringTable.GetText50()) AndAlso blockRecord.XrefStatus = Autodesk.AutoCAD.DatabaseServices.XrefStatus.NotAnXref Then
					' get all raster images in the current Block Record
					For Each id As ObjectId In blockRecord
						Dim raster As RasterImage = TryCast(trans.GetObject(id, OpenMode.ForRead), RasterImage)
						'add raster image to list
						If Not (raster Is Nothing) Then
							blkRasterRefColl.Add(raster)
						End If
					Next
				End If
			Next

			'Criteria: rotation equal to 0, X scale equal to Y scale, and a positive Z axis orientation

			'List of raster image defs that have to be handled individually
			Dim individualDefIds As List(Of ObjectId) = New List(Of ObjectId)()
			'This is List of each raster image that we have to handle individually afterwards. 
			Dim rasterToHandleIndi As List(Of List(Of ObjectId)) = New List(Of List(Of ObjectId))()
			' A reference qualifies for a shared group when rotation is exactly 0, X scale equals
			' Y scale and the orientation's Z axis points up; any other reference gets its own
			' one-item group.
			Dim singleRef As List(Of ObjectId) = New List(Of ObjectId)()
			'Check every raster image if it fullfills the criteria
			'Dont fullfill criteria = needs to be handled individually
			For Each riid As ObjectId In currentBatch.rasterDefIds


				'This List contains all the objects that fullfill the criteria.
				Dim riidFullf As List(Of ObjectId) = New List(Of ObjectId)()

				For Each ri As RasterImage In blkRasterRefColl

					'If our RI fullfill the criteria, we add it to our list with refs which don't need to be handled individually
					If riid = ri.ImageDefId Then
						If ri.Rotation = 0 Then

							If ri.Scale.X = ri.Scale.Y Then
								If ri.Orientation.Zaxis.Z > 0 Then
									riidFullf.Add(ri.Id)
									' Continue For moves on to the next raster reference, so
									' qualifying ones are not also queued individually.
									Continue For
								End If
							End If
						End If
						'Mark the ri def to be handled individually as well, so we just add these :
						CadHelpers.LogMessage(StringTable.GetText21(), False)
						CadHelpers.LogMessage(StringTable.GetText51(), False)
						individualDefIds.Add(riid)
						singleRef = New List(Of ObjectId)()
						singleRef.Add(ri.Id)
						rasterToHandleIndi.Add(singleRef)
					End If

				Next
				'Add the list of objects that fullfill criteria (for each index of Rasterdefs)
				currentBatch.rasterRefGroups.Add(riidFullf)

			Next


			' Individual groups are appended after the shared ones, repeating their definition
			' ids. Example: def A with r1 upright and r2 rotated gives rasterDefIds [A, A] and
			' groups [[r1], [r2]].
			If individualDefIds.Count > 0 Then
				'Now we start handling the individual ones which dont fulfill our criteria
				currentBatch.rasterDefIds.AddRange(individualDefIds)
				currentBatch.rasterRefGroups.AddRange(rasterToHandleIndi)
				' Both paths meet at handleSingle; leaving the Using block disposes the read
				' transaction without committing.
				GoTo handleSingle
			End If
		Else
			ThisEditor.WriteMessage(StringTable.GetText52())
		End If
	End Using

handleSingle:
	'Done, now we check if theres any rasterdefs left. If this is the case, we init the handling of dwg conversion
	If currentBatch.rasterDefIds.Count > 0 Then
		ProcessNextRasterDef()
		Exit Sub
	End If
	'That means we are done with the single dwg, and can continue to our next one. 
cleanup:
	' Outside a batch nothing is queued and the run simply stops.
	If currentBatch.drawingIndex > 0 Then
		ThisDocument.SendStringToExecute(StringTable.GetText53(), True, False, True)
	End If

End Sub
#End Region

#Region "Handle Non-fullfilling Raster Images, Save as new Dwg"

''' <summary>
''' Handles one definition per call and advances rasterDefIndex before queuing a command, so the
''' next RunConversion knows where it is; once all are done it resets the index and replaces the
''' rasters.
''' </summary>
Private Shared Sub ProcessNextRasterDef()
	Dim rasterd As RasterImageDef
	Dim rasterFileName As String = ""
	Dim isFinished As Boolean = False


	If currentBatch.rasterDefIndex >= currentBatch.rasterDefIds.Count Then
		currentBatch.rasterDefIndex = 0
		ReplaceRastersWithOle()
		Exit Sub
	Else
		Dim trans As Transaction = NewTrans(Nothing)
		Using trans
			Dim rasterDefId As ObjectId = currentBatch.rasterDefIds(currentBatch.rasterDefIndex)
			rasterd = DirectCast(trans.GetObject(rasterDefId, OpenMode.ForRead), RasterImageDef)
			rasterFileName = rasterd.ActiveFileName
			Dim riL As List(Of ObjectId) = currentBatch.rasterRefGroups(currentBatch.rasterDefIndex)

			currentBatch.rasterDefIndex += 1

			' An empty group, such as a definition whose references all failed the criteria, has
			' nothing to insert.
			If riL.Count = 0 Then
				isFinished = True
				GoTo conti
			End If


			Try
				' Only the group's first reference decides the orientation of the clipboard image;
				' every member of a group shares its definition and, apart from individual groups,
				' meets the upright criteria.
				Dim rasteri As RasterImage = TryCast(trans.GetObject(riL(0), OpenMode.ForRead), RasterImage)

				'Open Image 
				CopyImageToClipboard(rasterd, rasteri)

			Catch ex As System.Exception

				CadHelpers.LogMessage(StringTable.GetText54() + ex.Message, False)
				isFinished = True
			End Try
			GoTo conti
		End Using
conti:
		' The extra command string is queued once, before the first definition's commands.
		If (currentBatch.rasterDefIndex = 1) Then
			ThisDocument.SendStringToExecute(StringTable.GetText55(), True, False, True)
		End If


		If isFinished = True Then
			'Nothing to insert for this raster image def.
			'We will add a nullpointer id to our list to so that the next function skips the insertion process
			currentBatch.oleIds.Add(New ObjectId())
			' The placeholder keeps oleIds at one entry per processed definition, so RunConversion
			' sees it as recorded and moves straight to the next one.
			ThisDocument.SendStringToExecute(StringTable.GetText37(), True, False, True)
		Else
			CadHelpers.LogMessage(StringTable.GetText56() + rasterFileName, False)

			' The queued command is made of four string-table parts and ends with the same part
			' sent on other paths.
			Dim str As String = StringTable.GetText57()
			str += StringTable.GetText58()
			str += StringTable.GetText59()
			str += StringTable.GetText60()

			str += StringTable.GetText37()
			ThisDocument.SendStringToExecute(str, True, False, True)
		End If

	End If
End Sub

''' <summary>
''' Loads the image file and turns it to match how the reference is drawn, so the pasted frame looks
''' like the raster it replaces.
''' </summary>
Private Shared Sub CopyImageToClipboard(ByVal rasterd As RasterImageDef, ByVal rasteri As RasterImage)
	Dim pictureB As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox()
	'Load File
	pictureB.Load(rasterd.ActiveFileName)

	'eventually apply a couple of flipimage options to normalize the picture according to the postion in the drawing.
	If ((rasteri.Scale.X * rasteri.Scale.Y) < 0) Then
		'dimension of the object to be analysed is negagive, so either dimensionX and/or dimensionY are negative 
		If (rasteri.Scale.X < 0) Then
			'flip image horizontally
			pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipX)
		Else
			'flip image vertically
			pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipY)
		End If
	End If

	' A downward Z axis is answered with Rotate180FlipX, which amounts to a vertical flip.
	If (rasteri.Orientation.Zaxis.Z < 0) Then
			'flip image vertically to compensate zaxis of orientation
			pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipX)
		End If

	'rotate image accordingly
	If (rasteri.Rotation <> 0) Then
			' Radians to degrees, rounded to two places so values near right angles match: π/2 →
			' 90.00. GDI+ turns clockwise, so 90° maps to Rotate270 and 270° to Rotate90.
			Dim degrees As Double = Math.Round((rasteri.Rotation / Math.PI * 180), 2)

			If degrees = 90 Then
				pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipNone)
			ElseIf degrees = 180 Then
				pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipNone)
			ElseIf degrees = 270 Then
				pictureB.Image.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)

			Else

			CadHelpers.LogMessage(StringTable.GetText21(), False)
			CadHelpers.LogMessage(StringTable.GetText61(), False)

				' Any other angle goes through RotateImage, which enlarges the bitmap to fit.
				RotateImage(pictureB, rasteri.Rotation, rasterd.ActiveFileName)

		End If
	End If

	'Clear clipboard
	System.Windows.Forms.Clipboard.Clear()

	'Move image to clipboard
	System.Windows.Forms.Clipboard.SetImage(pictureB.Image)
	' The bitmap is handed to the clipboard before the picture box is disposed.
	pictureB.Dispose()

End Sub

''' <summary>
''' Draws the image rotated by the given radians onto a white bitmap sized to the rotated corners'
''' bounding box, then puts it in place of the picture box image.
''' </summary>
Private Shared Sub RotateImage(ByVal rotatePictureBox As System.Windows.Forms.PictureBox, ByVal rotation As Double, ByVal filename As String)

	Dim bmp As Bitmap = New Bitmap(rotatePictureBox.Image)

	Dim imgWidth As Single = bmp.Width
	Dim imgHeight As Single = bmp.Height

	'temporary matrix, top left, top right, bottom left, bottom right
	Dim corner() As Point = New Point() {New Point(0, 0), New Point(CInt(imgWidth), 0), New Point(0, CInt(imgHeight)), New Point(CInt(imgWidth), CInt(imgHeight))}

	'suppose that rotation takes place around the middle of the picture
	Dim halfWidth As Single = imgWidth / 2
	Dim halfHeight As Single = imgHeight / 2

	'move origin of coordinate from top left to mid of image
	Dim k As Long = 0
	Do Until k > 3
		' Corners are moved so the image center is the origin, which makes the rotated box
		' symmetric about it.
		corner(k).X -= halfWidth
		corner(k).Y -= halfHeight
		k += 1
	Loop

	'rotate the corners
	Dim firstsin As Single = CSng(System.Math.Sin(rotation))
	Dim firstcos As Single = CSng(System.Math.Cos(rotation))
	k = 0
	Do Until k > 3
		Dim a0 As Single = corner(k).X
		Dim b0 As Single = corner(k).Y
		' Rotated corners are rounded to whole pixels. Example: 100×50 at π/2 gives corners
		' (−25,50), (−25,−50), (25,50), (25,−50).
		corner(k).X = CInt(a0 * firstcos + b0 * firstsin)
		corner(k).Y = CInt(-a0 * firstsin + b0 * firstcos)
		k += 1
	Loop

	'bring back coordinate to top left (find the smallest values in term of x and y)
	Dim mnx As Single = corner(0).X
	Dim mny As Single = corner(0).Y
	k = 1
	Do Until k > 3
		If mnx > corner(k).X Then
			mnx = corner(k).X
		End If
		If mny > corner(k).Y Then
			mny = corner(k).Y
		End If
		k += 1
	Loop
	k = 0
	Do Until k > 3
		' Corners are shifted by the smallest X and Y so the rotated box starts at (0,0).
		corner(k).X -= mnx
		corner(k).Y -= mny
		k += 1
	Loop

	' By symmetry the box runs from mnx to −mnx, so its size is −2·mnx by −2·mny; the example
	' above gives 50×100.
	Dim newbmp As Bitmap = New Bitmap(CInt(-2 * mnx), CInt(-2 * mny))
	Dim ctrX As Long = 0
	Do Until ctrX > newbmp.Width - 1
		Dim ctrY As Long = 0
		Do Until ctrY > newbmp.Height - 1
			' Every pixel is set white one at a time, so the corners outside the rotated picture
			' stay white.
			newbmp.SetPixel(CInt(ctrX), CInt(ctrY), Color.White)
			ctrY += 1
		Loop
		ctrX += 1
	Loop

	' A warning naming the file is logged when the result exceeds 2000 pixels in both directions.
	If -mnx > 1000 And -mny > 1000 Then
		CadHelpers.LogMessage(StringTable.GetText62(), True)
		CadHelpers.LogMessage(StringTable.GetText63() + filename, True)
		CadHelpers.LogMessage(StringTable.GetText21(), True)
	End If

	Dim graphi As Graphics = Graphics.FromImage(newbmp)

	' DrawImage takes three destination points (upper-left, upper-right, lower-left) and infers
	' the fourth, so the bottom-right corner is dropped.
	ReDim Preserve corner(2)

	graphi.DrawImage(bmp, corner)
	graphi.Dispose()
	bmp.Dispose()

	' The old image is disposed before the new bitmap takes its place.
	rotatePictureBox.Image.Dispose()
	rotatePictureBox.Image = newbmp

End Sub
#End Region

#Region "Insert each Raster Image def as Ole, set pos accordingly and save dwg"

''' <summary>
''' Records the OLE frame that the queued command inserted, found as the last entity in the current
''' space, then moves on to the next definition.
''' </summary>
Private Shared Sub CaptureInsertedOle()
	Dim trans As Transaction = NewTrans(Nothing)
	Dim acad As AcadDrawing = New AcadDrawing(ThisDatabase(), trans)
	Using trans

		Dim lastId As ObjectId
		Dim block As BlockTableRecord = acad.CurSpace(OpenMode.ForRead)
		For Each id As ObjectId In block
			lastId = id
		Next
		Dim ole As Ole2Frame = TryCast(trans.GetObject(lastId, OpenMode.ForRead), Ole2Frame)
		' When the last entity is not an OLE frame, a null id is recorded, so that definition's
		' rasters are left in place later.
		If ole Is Nothing Then
			currentBatch.oleIds.Add(New ObjectId())
		Else
			currentBatch.oleIds.Add(ole.ObjectId)
		End If

	End Using

	ProcessNextRasterDef()
End Sub

''' <summary>
''' Final pass for the drawing: clones each captured frame over its group's rasters, removes
''' definitions left without rasters, erases the template frames and commits in one transaction.
''' </summary>
Private Shared Sub ReplaceRastersWithOle()

	Dim trans As Transaction = NewTrans(Nothing)
	Dim acad As AcadDrawing = New AcadDrawing(ThisDatabase(), trans)

	Using trans

		'Set layer to unlock
		Dim layers As LayerTable = acad.Layers(OpenMode.ForRead)
		' The layer named by a system variable read through the string table is unlocked for the
		' pass and relocked at the end if it was locked.
		Dim curLayerId As ObjectId = layers(CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(StringTable.GetText64())))
		Dim curLayer As LayerTableRecord = DirectCast(trans.GetObject(curLayerId, OpenMode.ForWrite), LayerTableRecord)

		Dim curLayerLocked As Boolean = curLayer.IsLocked
		curLayer.IsLocked = False

		Dim dictId As ObjectId = RasterImageDef.GetImageDictionary(ThisDatabase)
		Dim rid As DBDictionary = TryCast(trans.GetObject(dictId, OpenMode.ForWrite), DBDictionary)

		Dim count As Int32 = currentBatch.rasterDefIds.Count
		CadHelpers.LogMessage(CStr(count) + StringTable.GetText65(), False)

		Dim ri As RasterImageDef
		Dim OleId As ObjectId
		Dim defIndex As Int32 = 0
		Dim refIds As List(Of ObjectId)
		Dim raster As RasterImage


		Try
			For Each defId As ObjectId In currentBatch.rasterDefIds
				'We need the index of each
				ri = DirectCast(trans.GetObject(defId, OpenMode.ForWrite), RasterImageDef)
				' defIndex walks rasterDefIds, oleIds and rasterRefGroups together; one exception
				' stops all remaining definitions, but the cleanup below still runs.
				OleId = currentBatch.oleIds(defIndex)
				refIds = currentBatch.rasterRefGroups(defIndex)

				count = refIds.Count
				CadHelpers.LogMessage(CStr(count) + StringTable.GetText66(), False)

				For Each riid As ObjectId In refIds
					raster = TryCast(trans.GetObject(riid, OpenMode.ForRead), RasterImage)
					Dim rasterLayerId As ObjectId = layers(raster.Layer)
					Dim rasterLayer As LayerTableRecord = DirectCast(trans.GetObject(rasterLayerId, OpenMode.ForWrite), LayerTableRecord)
					' A locked raster layer is unlocked only while its raster is replaced, then
					' locked again.
					If rasterLayer.IsLocked = True Then
						rasterLayer.IsLocked = False
						ReplaceRasterWithOle(raster, acad, OleId)
						rasterLayer.IsLocked = True
					Else
						ReplaceRasterWithOle(raster, acad, OleId)
					End If

				Next


				defIndex += 1
			Next
		Catch ex As System.Exception
			CadHelpers.LogMessage(StringTable.GetText71() + ex.Message, True)
		End Try
		Try
			For Each defId As ObjectId In currentBatch.rasterDefIds
				' A def stays while any of its references is still a raster image, skipped or failed.
				If currentBatch.rasterRefGroups.Where(Function(refs, i) currentBatch.rasterDefIds(i) = defId).Any(Function(refs) refs.Exists(Function(r) Not r.IsErased)) Then Continue For
				Dim rasterDef As RasterImageDef = DirectCast(trans.GetObject(defId, OpenMode.ForWrite), RasterImageDef)
				rasterDef.Unload(True)
				rid.Remove(defId)
			Next
		Catch ex As System.Exception
		End Try
		' Erases the inserted template frames; the clones made from them stay, and null
		' placeholders are skipped.
		For Each templateId As ObjectId In currentBatch.oleIds
			If templateId <> ObjectId.Null Then
				Dim oleTemplate As Ole2Frame = DirectCast(trans.GetObject(templateId, OpenMode.ForWrite), Ole2Frame)
				oleTemplate.Erase()
			End If
		Next

		If curLayerLocked = True Then
			curLayer.IsLocked = True
		End If

		CadHelpers.LogMessage(StringTable.GetText67(), False)

		' State is cleared before the commit, and rasterDefIndex was already reset to zero, so the
		' next drawing starts fresh.
		currentBatch.ResetState()

		trans.Commit()
		ThisEditor.Regen()

	End Using

	' In a batch, queues the command that continues the batch; otherwise ends the run, flushes the
	' log and queues a final command string.
	If currentBatch.drawingIndex > 0 Then
		ThisDocument.SendStringToExecute(StringTable.GetText53(), True, False, True)
	Else
		currentBatch = Nothing
		CadHelpers.FlushLog()
		ThisDocument.SendStringToExecute(StringTable.GetText68(), True, False, True)
	End If
End Sub

''' <summary>
''' Deep-clones the template frame into the raster's owning block, sizes and places it over the
''' raster's extents, copies its layer and erases the raster; a null template leaves the raster
''' untouched.
''' </summary>
Private Shared Sub ReplaceRasterWithOle(ByVal raster As RasterImage, ByVal ad As AcadDrawing, ByVal templateId As ObjectId)

	raster.UpgradeOpen()

	Dim rasterDef As RasterImageDef = TryCast(ad.Transaction.GetObject(raster.ImageDefId, OpenMode.ForRead), RasterImageDef)

	Dim templateIds As ObjectIdCollection = New ObjectIdCollection()

	Dim idMapping As IdMapping = New IdMapping()
	Try
		If templateId = New ObjectId() Then
			CadHelpers.LogMessage(StringTable.GetText69(), False)
		Else
			templateIds.Add(templateId)
			ad.Database.DeepCloneObjects(templateIds, raster.BlockId, idMapping, False)

			' The IdMapping built by DeepCloneObjects gives the new clone's id for the template
			' id.
			Dim idPair As IdPair = idMapping(templateId)
			Dim CloneId As ObjectId = idPair.Value

			Dim clone As Ole2Frame = DirectCast(ad.Transaction.GetObject(CloneId, OpenMode.ForWrite), Ole2Frame)

			'Now do what ever you want to do with the OLE
			clone.WcsHeight = raster.Height
			clone.WcsWidth = raster.Width

			Dim lowerLeft As Point3d
			Dim upperRight As Point3d
			Dim lowerRight As Point3d
			Dim upperLeft As Point3d
			' The extents form an axis-aligned box; the clipboard image was already turned to the
			' drawn orientation, so the frame fills that box. Computed corners are set to Z = 0.
			Dim extents As Extents3d = raster.GeometricExtents()


			lowerLeft = extents.MinPoint
			upperRight = extents.MaxPoint
			upperLeft = New Point3d(lowerLeft.X, upperRight.Y, 0)
			lowerRight = New Point3d(upperRight.X, lowerLeft.Y, 0)

			' Rectangle3d takes its corners in the order upper-left, upper-right, lower-left,
			' lower-right.
			Dim OleFrameRect As Rectangle3d = New Rectangle3d(upperLeft, upperRight, lowerLeft, lowerRight)


			clone.Position3d = OleFrameRect

			'Make sure layers match
			clone.LayerId = raster.LayerId

			'Delete the cursed RasterImage Stuff

			raster.Erase()

			CadHelpers.LogMessage(StringTable.GetText70(), False)
		End If
	Catch ex As System.Exception
		' A failure is logged and the raster stays, which keeps its definition from removal in
		' ReplaceRastersWithOle.
		CadHelpers.LogMessage(StringTable.GetText71() + ex.Message, False)
	End Try

End Sub
#End Region

End Class
