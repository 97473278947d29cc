' Builds a Revit DWGExportOptions object with an empty layer mapping and fixed line scaling,
' object preference, view merging, property override, shared-coordinate and unit settings, and
' returns it.
Imports Autodesk.Revit.DB
Public Class exportOptions

    Public Shared Function myDWGExportOptions()
        Dim opt As New DWGExportOptions

        opt.LayerMapping = ""

        ' Each property is assigned several times in a row, so only the last value stands:
        ' ViewScale here, then Object, True, NewLayer and True below.
        opt.LineScaling = LineScaling.ModelSpace
        opt.LineScaling = LineScaling.PaperSpace
        opt.LineScaling = LineScaling.ViewScale


        opt.ACAPreference = ACAObjectPreference.Geometry
        opt.ACAPreference = ACAObjectPreference.Object


        opt.MergedViews = False
        opt.MergedViews = True

        opt.PropOverrides = PropOverrideMode.ByEntity
        opt.PropOverrides = PropOverrideMode.ByLayer
        opt.PropOverrides = PropOverrideMode.NewLayer

        opt.SharedCoords = False
        opt.SharedCoords = True

        ' Exported geometry is written in centimeters.
        opt.TargetUnit = ExportUnit.Centimeter
        Dim al = [Enum].GetValues(GetType(ExportUnit))
        Return opt

    End Function

End Class
