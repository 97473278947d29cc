' Loads the spreadsheet control tables that a batch run needs into shared arrays of ProcessFiles,
' choosing them by the option flags, and prepares the nested-family output folder. preProcess
' stops at the first failure, shows a message and returns False. Each load appends a line to
' errlogString. The two view helpers set a view as the document's preview and export a view to an
' image file, then create a linked ImageType from that file.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Partial Public Class ProcessFiles

    ''' <summary>
    ''' Folder holding the editable copies of the control spreadsheets; every table except the ANZRS
    ''' categories is read from here.
    ''' </summary>
    Public Shared cntrlDirectory As String
    Public Shared nestDir As String
    ''' <summary>
    ''' Each table holds the rows that ExcelRead returns, with the first dimension indexing rows;
    ''' the other procedures of ProcessFiles read them through these shared fields.
    ''' </summary>
    Public Shared anzrsCat As String(,)
    Public Shared renameFams As String(,)
    Public Shared replaceText As String(,)
    Public Shared fixText As String(,)
    Public Shared updCatVals As String(,)
    Private matVals As String(,)

    ''' <summary>
    ''' The order of loads matters only where two loads write the same field. With cbDis set, every
    ''' spreadsheet load is skipped except the ANZRS categories, and the nested folder is still
    ''' created.
    ''' </summary>
    Private Function preProcess() As Boolean
        'load control data files
        If cbRenPar And Not cbDis Then
            errlogString = errlogString & errFiller & "Preprocess - Loading Shared Parameters definitions" & vbCrLf
            ' spOK starts as False, so preprocessing stops unless the call below leaves it True.
            Dim spOK As Boolean
            LoadAllSharedParametersFromFile(spOK)
            If spOK = False Then
                'shared param file not open
                Return False
            End If
        End If

        Try
            errlogString = errlogString & errFiller & "Preprocess - Loading ANZRS Categories definitions" & vbCrLf
            ' This table is loaded on every run whatever the flags, straight from Command.arData
            ' rather than the control folder.
            anzrsCat = ExcelRead(Command.arData & excelFileName("anzrs_categories"))
        Catch
            MsgBox("Failed reading " & wrap(Command.arData & excelFileName("anzrs_categories"), , , ","))
            Return False
        End Try

        If cbRename And Not cbDis Then
            Try
                'copy from Extra Resources to Documents where it can be updated
                If Not System.IO.File.Exists(cntrlDirectory & excelFileName("HOTF-FileRenameMap")) Then
                    System.IO.File.Copy(Command.arData & excelFileName("HOTF-FileRenameMap"), cntrlDirectory & excelFileName("HOTF-FileRenameMap"))
                End If

                renameFams = ExcelRead(cntrlDirectory & excelFileName("HOTF-FileRenameMap"))
                errlogString = errlogString & errFiller & "Preprocess - Loading Family Renaming definitions" & vbCrLf
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("HOTF-FileRenameMap"), , , ","))
                Return False
            End Try
        End If

        If cbText And Not cbDis Then
            Try
                errlogString = errlogString & errFiller & "Preprocess - Loading TextStyle control definitions" & vbCrLf
                fixText = ExcelRead(cntrlDirectory & excelFileName("fixtextstyle"))
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("fixtextstyle"), , , ","))
                Return False
            End Try
        End If

        If cbrenNest And Not cbDis Then
            Try
                errlogString = errlogString & errFiller & "Preprocess - Loading nested family renaming definitions" & vbCrLf
                ' This writes the same field as the rename map, so when cbRename and cbrenNest are
                ' both set, this table replaces the one loaded above.
                renameFams = ExcelRead(cntrlDirectory & excelFileName("fixfams"))
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("fixfams"), , , ","))
                Return False
            End Try
        End If

        If cbRepText And Not cbDis Then
            Try
                errlogString = errlogString & errFiller & "Preprocess - Loading text replacement definitions" & vbCrLf
                replaceText = ExcelRead(cntrlDirectory & excelFileName("fixtext"))
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("fixtext"), , , ","))
                Return False
            End Try
        End If

        If cbRenMat And Not cbDis Then
            Try
                errlogString = errlogString & errFiller & "Preprocess - Loading Material Renaming definitions" & vbCrLf
                matVals = ExcelRead(cntrlDirectory & excelFileName("fixmats"))
                ' An upper bound below 1 means the table has no row past row 0, or is empty at -1,
                ' and the run is refused.
                If matVals.GetUpperBound(0) < 1 Then
                    MsgBox("No material updating has been defined. Please correct.")
                    Return False
                End If
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("fixmats"), , , ","))
                Return False
            End Try
        End If

        If cbSaveNested Then
            ' The folder sits under the chosen save folder, for example "C:\Out" gives
            ' "C:\Out\Nested Families".
            nestDir = tbSavefolder & "\Nested Families"
            If (Not System.IO.Directory.Exists(nestDir)) Then
                Try
                    System.IO.Directory.CreateDirectory(nestDir)
                Catch ex As Exception
                    MsgBox("Nested family save directory creation failed." & vbCrLf & ex.Message)
                    Return False
                End Try
            End If
        End If

        If cbUpdCats And Not cbDis Then

            Try
                updCatVals = ExcelRead(cntrlDirectory & excelFileName("fixcats"))
                ' The same row-count rule as the material table applies here.
                If updCatVals.GetUpperBound(0) < 1 Then
                    MsgBox("No category updating has been defined. Please correct.")
                    Return False
                End If
            Catch
                MsgBox("Failed reading " & wrap(cntrlDirectory & excelFileName("fixcats"), , , ","))
                Return False
            End Try
        End If

        'error log file start
        errlogString = errlogString & Date.Today.ToString & vbCrLf
        ' The date goes both to the in-memory log and to the scan output file, marking where this
        ' run's entries begin.
        writelog(Date.Today.ToString, scanOutputFile)

        Return True
    End Function

    ''' <summary>
    ''' Revit shows the chosen view as the file preview, and ForceViewUpdate(True) asks it to
    ''' regenerate that preview.
    ''' </summary>
    Private Function setPreviewIcon(ByRef v As DB.View) As Object
        Dim previewSettings As DocumentPreviewSettings = v.Document.GetDocumentPreviewSettings()
        previewSettings.PreviewViewId = v.Id
        previewSettings.ForceViewUpdate(True)
    End Function

    Private Function setImageViewType(v As DB.View, Optional append As String = "", Optional res As ImageResolution = ImageResolution.DPI_300, Optional pix As Integer = 200) As ImageType
        ' The prefix joins two parts of the document path with a trailing hyphen, and the view
        ' name is added to it, so view "Level 1" exports to a path ending in "-Level 1".
        Dim filePrefix As String = getFileNameOrPath(v.Document.PathName, True, False) & getFileNameOrPath(v.Document.PathName, False, True) & "-"
        Dim options As New ImageExportOptions With {.FitDirection = FitDirectionType.Horizontal, .ImageResolution = res, .PixelSize = pix, .ViewName = v.Name, .ZoomType = ZoomFitType.FitToPage, .FilePath = filePrefix & v.Name}
        options.ExportRange = ExportRange.SetOfViews
        Dim viewIds As New List(Of ElementId)
        viewIds.Add(v.Id)
        options.SetViewsAndSheets(viewIds)
        ' The export covers only this one view, because ExportRange is SetOfViews with a single
        ' id.
        v.Document.ExportImage(options)

        Dim imagePath As String
        Dim trans As Transaction
        Dim imageTypes As List(Of Element)
        Dim newType As ImageType
        ' After this call, imagePath is used as the location of the renamed image; if the call
        ' returns False, no image type is made.
        If outofhours.renameImageFile(filePrefix, v.Name, v, imagePath, append) Then
            trans = New Transaction(v.Document, "AddImageType")
            ' A transaction is started only when none is already open, because the document can't
            ' be changed outside one.
            If Not v.Document.IsModifiable Then
                trans.Start()
            End If
            imageTypes = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().OfClass(GetType(ImageType)).ToElements()
            For Each existingType As ImageType In imageTypes
                ' Any image type already pointing at the same file is removed before the new one
                ' is created.
                If existingType.Path = imagePath Then
                    v.Document.Delete(existingType.Id)
                End If
            Next
            ' ImageTypeSource.Link makes the type refer to the file on disk rather than hold an
            ' embedded copy.
            newType = ImageType.Create(v.Document, New ImageTypeOptions(imagePath, False, ImageTypeSource.Link))
            If trans.HasStarted() Then
                trans.Commit()
                trans.Start()
                v.Document.Delete(newType.Id)
                trans.Commit()
            End If
            Return newType
        Else
            Return Nothing
        End If
    End Function

End Class
