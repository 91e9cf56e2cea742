' Manages raster images in a drawing's model space that are tagged with the configured application
' name. InsertRaster creates an image definition through AddImageDef, places a RasterImage entity
' stretched between two corner points, and sends that entity to the back of the draw order.
' RasterExists looks up a tagged definition by name, and EraseRaster erases every tagged
' definition and drops it from the image dictionary. The three public methods share the Locked
' flag, so each one waits, pumping Windows messages, until another has finished. Each method locks
' the given document, or the active one when none is passed, for the length of its database work.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.Geometry
Imports Exception = ZwSoft.ZwCAD.Runtime.Exception


Public Class RasterManager
    ''' <summary>
    ''' Shared busy flag. Each public method waits while it is True, sets it for its own work and
    ''' clears it afterwards.
    ''' </summary>
    Public Shared Locked As Boolean = False
    Public Shared Sub EraseRaster(Optional ByVal oDoc As Document = Nothing)
        ' DoEvents keeps the UI responsive while waiting, and it also lets a call that is already
        ' running finish and clear the flag.
        While Locked
            System.Windows.Forms.Application.DoEvents()
        End While
        Locked = True

        Dim doc As Document = If(IsNothing(oDoc), Application.DocumentManager.MdiActiveDocument, oDoc)
        Try
            Using lock As DocumentLock = doc.LockDocument()
                Dim db As Database = doc.Database

                Dim trR As Transaction = db.TransactionManager.StartTransaction()
                Using trR
                    Dim bt As BlockTable = trR.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = trR.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    ' work in the RasterImageDef objects and Erase dictionary
                    Dim imgId As ObjectId = RasterImageDef.GetImageDictionary(db)

                    If Not imgId.IsNull Then
                        Dim dict As DBDictionary = TryCast(trR.GetObject(imgId, OpenMode.ForWrite), DBDictionary)
                        Dim erasedDefIds As New List(Of Object)
                        For Each entry As System.Collections.DictionaryEntry In dict
                            ' With key "<AppName>_plan" the match index is 2 instead of 0. Because
                            ' of the padding, the greater-than-zero test accepts the prefix at the
                            ' very start of a key as well as anywhere later in it.
                            Dim paddedKey = ",," & entry.Key
                            If (paddedKey.IndexOf(ConfigLoader.Config.AppName & "_") > 0) Then
                                ' Erasing marks the definition erased within this transaction; its
                                ' dictionary entry is removed only after the loop.
                                TryCast(trR.GetObject(entry.Value, OpenMode.ForWrite), RasterImageDef).Erase()
                                erasedDefIds.Add(entry.Value)
                            End If
                        Next
                        ' Entries are removed after the enumeration ends, because removing them
                        ' inside the For Each would change the dictionary being enumerated. Remove
                        ' is passed the definition's ObjectId, taken from the entry value.
                        While erasedDefIds.Count > 0
                            dict.Remove(erasedDefIds(0))
                            erasedDefIds.Remove(erasedDefIds(0))
                        End While

                    End If

                    trR.Commit()
                End Using
            End Using
        Finally
            ' Clearing the flag in Finally means an exception from the database work still
            ' releases it, while the exception itself still reaches the caller.
            Locked = False
        End Try
        ' The screen refresh runs after the document lock is released, so it shows the committed
        ' erasure.
        doc.Editor.UpdateScreen()
    End Sub
    ''' <summary>
    ''' The name checked is "&lt;AppName&gt;_" plus RasterName, so RasterName must be the part of
    ''' the stored definition name after that prefix. For example, a definition stored as
    ''' "&lt;AppName&gt;_plan.png" is found with "plan.png".
    ''' </summary>
    Public Shared Function RasterExists(ByVal RasterName As String, Optional ByVal oDoc As Document = Nothing) As Boolean
        Dim bFind As Boolean = False
        While Locked
            System.Windows.Forms.Application.DoEvents()
        End While
        Locked = True
        Try

            Dim doc As Document = If(IsNothing(oDoc), Application.DocumentManager.MdiActiveDocument, oDoc)
            Dim lock As DocumentLock = doc.LockDocument()
            Dim db As Database = doc.Database

            Dim tr As Transaction = db.TransactionManager.StartTransaction()
            Using tr
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' work in the RasterImageDef objects and entities dictionaries
                Dim imgId As ObjectId = RasterImageDef.GetImageDictionary(db)
                If Not imgId.IsNull Then
                    Dim dict As DBDictionary = TryCast(tr.GetObject(imgId, OpenMode.ForRead), DBDictionary)
                    If dict.Contains(ConfigLoader.Config.AppName & "_" & RasterName) Then
                        bFind = True
                    End If
                End If
                tr.Commit()
            End Using
            lock.Dispose()
        Catch ex As System.Exception
        End Try
        ' The empty Catch above swallows any exception, so the flag is cleared here and a failed
        ' lookup returns False.
        Locked = False

        Return bFind
    End Function
    ''' <summary>
    ''' Adds one image from FileName with its lower-left corner at DownLeft and its upper-right
    ''' corner at UpRight. The corner size vectors take no Z difference, so the image lies flat at
    ''' DownLeft's elevation.
    ''' </summary>
    Public Shared Sub InsertRaster(ByVal FileName As String, ByVal Transparent As Boolean, ByVal DownLeft As Point3d, ByVal UpRight As Point3d, Optional ByVal oDoc As Document = Nothing)
        While Locked
            System.Windows.Forms.Application.DoEvents()
        End While
        Locked = True
        Try

            Dim doc As Document = If(IsNothing(oDoc), Application.DocumentManager.MdiActiveDocument, oDoc)
            Using lock As DocumentLock = doc.LockDocument()
                ' get the Model Space ID of the current database to normalize the image
                Dim modelSpaceId As ObjectId = SymbolUtilityServices.GetBlockModelSpaceId(doc.Database)
                ' create a collection of the new raster ids as raster objects are created
                Dim newRasterIds As New ObjectIdCollection()

                ' Creation and the draw-order change use separate transactions; newRasterIds
                ' carries the new entity's id into the second one.
                Using trans As Transaction = doc.TransactionManager.StartTransaction()
                    Dim btr As BlockTableRecord = TryCast(trans.GetObject(modelSpaceId, OpenMode.ForWrite), BlockTableRecord)

                    ' add the raster image definition
                    Dim imgDef As RasterImageDef = AddImageDef(doc.Database, trans, FileName)

                    If imgDef IsNot Nothing Then
                        ' tie all this together by adding a raster image entity
                        Dim rasterId As ObjectId
                        Dim imgEnt As New RasterImage()
                        ' tie this object to the image definition
                        imgEnt.ImageDefId = imgDef.ObjectId
                        ' add the raster image object to the model space
                        rasterId = btr.AppendEntity(imgEnt)

                        ' A null id means the entity was not added to model space, so insertion
                        ' stops by throwing.
                        If rasterId.IsNull Then
                            Throw New Exception(ErrorStatus.NullObjectId)
                        End If

                        ' track that this raster was added
                        newRasterIds.Add(imgEnt.ObjectId)

                        ' determine scale and position in WCS
                        imgEnt.Orientation = New CoordinateSystem3d(DownLeft, New Vector3d((UpRight.X - DownLeft.X), 0, 0), New Vector3d(0, (UpRight.Y - DownLeft.Y), 0))
                        ' The orientation set just above stretches the image between the corners.
                        ' For example, DownLeft (10,20) and UpRight (110,70) give origin (10,20),
                        ' a width vector of 100 along X and a height vector of 50 along Y.
                        imgEnt.AssociateRasterDef(imgDef)
                        imgEnt.Layer = "0"
                        ' Without Transparent, the default display options are kept.
                        If Transparent Then imgEnt.DisplayOptions = ImageDisplayOptions.Transparent
                        Try
                            ' Here we access a property that is not exposed in the SDK.
                            Dim pi As PropertyInfo = imgEnt.[GetType]().GetProperty("ShowImage")
                            ' If the property is absent or setting it fails, the image is still
                            ' added, only without that setting.
                            If pi IsNot Nothing Then
                                pi.SetValue(imgEnt, True, Nothing)
                            End If
                        Catch ex As System.Exception

                        End Try
                        ' Registering the entity with the transaction before Commit makes it part
                        ' of the committed changes.
                        trans.AddNewlyCreatedDBObject(imgEnt, True)
                        trans.Commit()
                    End If
                    imgDef.Dispose()
                End Using
                Using trans As Transaction = doc.TransactionManager.StartTransaction()
                    ' This block runs only when an image was added. Moving the image to the bottom
                    ' makes other model space entities draw over it.
                    If newRasterIds.Count > 0 Then
                        Dim btr As BlockTableRecord = TryCast(trans.GetObject(modelSpaceId, OpenMode.ForWrite), BlockTableRecord)
                        Dim dot As DrawOrderTable = trans.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite)
                        dot.MoveToBottom(newRasterIds)
                        trans.Commit()
                    End If
                End Using
                doc.Editor.UpdateScreen()
            End Using
        Catch ex As System.Exception

        End Try

        ' This line is reached even after a failure, because the Catch above swallows every
        ' exception. It also means a failed insertion, such as a missing file, gives the caller no
        ' error.
        Locked = False
    End Sub
    ''' <summary>
    ''' Returns the new definition, already stored in the image dictionary and registered with the
    ''' caller's transaction, or else throws; it never returns Nothing. The image dictionary is
    ''' created on first use.
    ''' </summary>
    Private Shared Function AddImageDef(ByVal db As Database, ByVal trans As Transaction, ByVal imageFilespec As String)
        If Not File.Exists(imageFilespec) Then
            Throw New FileNotFoundException(imageFilespec)
        End If

        Dim imageDictId As ObjectId = RasterImageDef.GetImageDictionary(db)

        If imageDictId.IsNull Then
            imageDictId = RasterImageDef.CreateImageDictionary(db)
        End If

        If imageDictId.IsNull Then
            Throw New InvalidOperationException("failed to get or create image dictionary")
        End If

        ' The dictionary is opened for read and upgraded to write only around SetAt, then
        ' downgraded again.
        Dim imageDict As DBDictionary = TryCast(trans.GetObject(imageDictId, OpenMode.ForRead), DBDictionary)
        If imageDict Is Nothing Then
            Throw New InvalidOperationException("Failed to open image dictionary")
        End If

        ' Add a new RasterImageDef object to the image dictionary.
        Dim imageDef As RasterImageDef = New RasterImageDef()
        imageDef.SourceFileName = imageFilespec
        imageDef.ResolutionUnits = Unit.Meter
        ' Load the image to establish its size in pixels.
        imageDef.Load()

        ' Use a unique image name derived from the filename. The "<AppName>_" prefix is what
        ' EraseRaster looks for, so every definition added here becomes removable by it; it is
        ' part of the name made unique, so no earlier definition is replaced.
        Dim sImageName As String = RasterImageDef.SuggestName(imageDict, ConfigLoader.Config.AppName & "_" & Path.GetFileName(imageFilespec))

        ' Fallback name example: "C:\img\plan.png" gives "<AppName>_plan".
        If String.IsNullOrEmpty(sImageName) Then
            sImageName = ConfigLoader.Config.AppName & "_" & Path.GetFileNameWithoutExtension(imageFilespec)
        End If

        imageDict.UpgradeOpen()
        ' SetAt returns the id of the stored definition. A null id is treated as failure, and the
        ' definition object is disposed before throwing.
        Dim imageDefId As ObjectId = imageDict.SetAt(sImageName, imageDef)
        imageDict.DowngradeOpen()

        If imageDefId.IsNull Then
            imageDef.Dispose()
            imageDef = Nothing
            Throw New InvalidOperationException("Failed to add image definition to image dictionary")
        End If

        ' Registering with the caller's transaction makes the definition part of that
        ' transaction's Commit.
        trans.AddNewlyCreatedDBObject(imageDef, True)

        Return imageDef
    End Function

End Class
