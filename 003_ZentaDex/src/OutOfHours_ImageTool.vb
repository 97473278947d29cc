' Exports one Revit view to an image file, taking pixel size and resolution from optional entries
' of a string array and falling back to 300 pixels at 72 DPI. The export writes under the save
' folder joined directly with the new name, then renameImageFile is called on that folder, name
' and view.
Option Compare Text
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI.Selection
Imports ZentaDex.utils
Imports ZentaDex.sheetsByTitleblock
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Partial Public Class outofhours
    Implements Autodesk.Revit.UI.IExternalCommand

#Region "Legacy Image Export Methods"

    Public Shared Function localExportImage(IMGData() As String, v As Autodesk.Revit.DB.View, savepath As String, newname As String, doc As Document)
        ' the size of the image - not used if directsize option is set.
        Dim imgsize As Integer = 300


        ' An upper bound of at least 1 means the array has two or more entries; a one-element
        ' array keeps 300.
        If IMGData.GetUpperBound(0) >= 1 Then
            If String.IsNullOrWhiteSpace(IMGData(1)) Then
            Else
                ' The string converts implicitly to Integer, so a non-numeric entry raises a
                ' conversion error.
                imgsize = IMGData(1)
            End If
        End If

        'resoulution of image being exported, is 0 the image size is set directly.
        Dim res As Autodesk.Revit.DB.ImageResolution = Autodesk.Revit.DB.ImageResolution.DPI_72

        If IMGData.GetUpperBound(0) >= 2 Then
            If String.IsNullOrWhiteSpace(IMGData(2)) Then
            Else
                ' Only the exact texts 150, 300 and 600 pick a higher DPI; anything else, for
                ' example 200, stays at 72.
                Select Case IMGData(2)
                    Case "150"
                        res = Autodesk.Revit.DB.ImageResolution.DPI_150
                    Case "300"
                        res = Autodesk.Revit.DB.ImageResolution.DPI_300
                    Case "600"
                        res = Autodesk.Revit.DB.ImageResolution.DPI_600
                    Case Else
                        res = Autodesk.Revit.DB.ImageResolution.DPI_72
                End Select
            End If
        End If


        ' build image export options.
        Dim ieo As New ImageExportOptions With {
            .FitDirection = FitDirectionType.Horizontal,
            .ImageResolution = res,
            .PixelSize = imgsize,
            .ViewName = v.Name,
            .ZoomType = ZoomFitType.FitToPage,
            .FilePath = savepath & newname
            }
        ' SetOfViews restricts the export to the ids passed to SetViewsAndSheets, which here is
        ' only this view.
        ieo.ExportRange = ExportRange.SetOfViews


        ' image export options includes only a set of views.
        Dim l As New List(Of ElementId)
        l.Add(v.Id)
        ieo.SetViewsAndSheets(l)
        ' export the views using the export options
        doc.ExportImage(ieo)


        ' update the filename
        Call renameImageFile(savepath, newname, v, Nothing, "")

        ' Always returns Nothing, so callers get no export result.
        Return Nothing

    End Function

#End Region


End Class
