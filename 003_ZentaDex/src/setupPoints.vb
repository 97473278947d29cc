Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Concrete Setout Points: marks setting-out points with markers, instances of the generic "SetoutPoint" family, as the
''' setupPointsForm dialog asks (the button that closed it has the focus). Mark Item marks the picked elements, Mark All
''' Items every structural concrete element (structural columns, framing, foundations and floors with a concrete face,
''' and walls too when asked): their plan corners, the centres of their arcs and points along them, and the places of
''' the chosen nested family's instances. Each element's points are numbered from the start number: the first one, when
''' it is the major point, "SOP1" (the prefix, or after the number as a suffix), the others "SOP1.1", "SOP1.2"...
''' Renumber numbers the markers again in that way, keeping which are major; Update marker coordinates writes each
''' marker's project coordinates into its SetoutX, SetoutY and SetoutZ parameters, which Load Parameters adds to the
''' generic models. Import points places markers at the X, Y, Z rows of a workbook (project or survey coordinates, in
''' project units), a fourth column's code choosing the family and type that the code mapping workbook gives for it.
''' The Load buttons load the default families from the family folder.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class setupPoints
    Implements IExternalCommand

    Private Const markerFamily As String = "SetoutPoint"
    Private Shared ReadOnly coordPars As String() = {"SetoutX", "SetoutY", "SetoutZ"}
    Private frm As setupPointsForm

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        frm = New setupPointsForm
        If frm.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Result.Cancelled
        Dim log As String = ""
        Select Case frm.ActiveControl.Name
            Case frm.cmdLoadDefault.Name : loadZentaDexFamily(markerFamily, frm.tbFamFolder.Text)
            Case frm.cmdLoadTag.Name : loadZentaDexFamily(markerFamily & "Tag", frm.tbFamFolder.Text)
            Case frm.cmdLoadNested.Name : loadZentaDexFamily(frm.ComboFam.Text, frm.tbFamFolder.Text)
            Case frm.cmdInitPars.Name : addCoordinateParameters()
            Case frm.cmdSelect.Name, frm.cmdMarkAll.Name
                Dim items As List(Of Element) = Nothing
                If frm.ActiveControl Is frm.cmdSelect Then
                    Dim picked = pickAnElement("Select an item for marking")
                    If picked IsNot Nothing Then items = New List(Of Element) From {picked}
                Else
                    items = concreteItems()
                End If
                If items Is Nothing OrElse items.Count = 0 Then Return Result.Cancelled
                log = markItems(items)
            Case frm.cmdRenumber.Name : log = renumber()
            Case frm.cmdUpdXYZ.Name : log = updateCoordinates(markers())
            Case frm.cmdImport.Name : log = importPoints()
        End Select
        If log <> "" Then advancedErrorlogbox(log, "Setout Points", "OK", "{", "}", "Item{Mark{X{Y{Z", False, "SETOUT POINTS")
        Return Result.Succeeded
    End Function

    ' The marker family's first type, loaded from the family folder when the project lacks it.
    Private Function markerSymbol() As FamilySymbol
        Dim sym As FamilySymbol = Nothing
        If loadZentaDexFamily(markerFamily, frm.tbFamFolder.Text, Nothing, sym) Is Nothing OrElse sym Is Nothing Then
            MsgBox("The " & markerFamily & " family is not loaded.")
            Return Nothing
        End If
        Return sym
    End Function

    Private Function markers() As List(Of FamilyInstance)
        Return New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().
            Where(Function(f) f.Symbol.Family.Name = markerFamily).OrderBy(Function(f) f.Id.IntegerValue).ToList()
    End Function

    ' Structural columns, framing, foundations and floors, and walls when asked, that have a concrete face.
    Private Function concreteItems() As List(Of Element)
        Dim cats As New List(Of BuiltInCategory) From {BuiltInCategory.OST_StructuralColumns, BuiltInCategory.OST_StructuralFraming,
                                                        BuiltInCategory.OST_StructuralFoundation, BuiltInCategory.OST_Floors}
        If frm.cbConcreteWalls.Checked Then cats.Add(BuiltInCategory.OST_Walls)
        Return New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsNotElementType().WherePasses(New ElementMulticategoryFilter(cats)).
            Where(Function(e) solids(e).Any(Function(s) s.Faces.Cast(Of Face)().Any(Function(f) getMatNamebyID(f.MaterialElementId).ToLower.Contains("concrete")))).ToList()
    End Function

    Private Shared Function solids(e As Element) As List(Of Solid)
        Dim opt As New Options
        Dim l As New List(Of Solid)
        For Each g As GeometryObject In e.Geometry(opt)
            If TypeOf g Is Solid Then l.Add(g)
            If TypeOf g Is GeometryInstance Then l.AddRange(DirectCast(g, GeometryInstance).GetInstanceGeometry().OfType(Of Solid)())
        Next
        Return l
    End Function

    ' An element's setout points: the plan corners of its solids (each at its lowest level), the centres of its arcs
    ' and points along them, and the places of the nested family's instances within it.
    Private Function setoutPoints(e As Element) As List(Of XYZ)
        Dim pts As New List(Of XYZ)
        Dim divisions As Integer = If(frm.rbFine.Checked, 16, If(frm.rbMedium.Checked, 8, 4))
        For Each s In solids(e)
            For Each ed As Edge In s.Edges
                Dim c = ed.AsCurve()
                pts.Add(c.GetEndPoint(0))
                pts.Add(c.GetEndPoint(1))
                Dim a = TryCast(c, Arc)
                If a Is Nothing Then Continue For
                If frm.cbCenter.Checked Then pts.Add(a.Center)
                If frm.cbCurves.Checked Then
                    For i = 1 To divisions - 1
                        pts.Add(a.Evaluate(i / divisions, True))
                    Next
                End If
            Next
        Next
        If frm.cbNested.Checked Then
            For Each fi In New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)()
                If fi.Symbol.Family.Name = frm.ComboFam.Text AndAlso fi.Symbol.Name = frm.comboType.Text AndAlso
                        (fi.SuperComponent IsNot Nothing AndAlso fi.SuperComponent.Id = e.Id OrElse fi.Id = e.Id) Then
                    pts.Add(TryCast(fi.Location, LocationPoint)?.Point)
                End If
            Next
        End If
        Return pts.Where(Function(p) p IsNot Nothing).GroupBy(Function(p) Math.Round(p.X, 4) & ";" & Math.Round(p.Y, 4)).
            Select(Function(g) g.OrderBy(Function(p) p.Z).First()).ToList()
    End Function

    ' The mark of a major point numbered n, and of its k-th minor point.
    Private Function label(n As Integer, Optional k As Integer = 0) As String
        Dim major = If(frm.cbSuffix.Checked, n & frm.tbPrefix.Text, frm.tbPrefix.Text & n)
        Return If(k = 0, major, major & "." & k)
    End Function

    Private Function markItems(items As List(Of Element)) As String
        Dim sym = markerSymbol()
        If sym Is Nothing Then Return ""
        Dim n As Integer = Val(frm.tbStartNo.Text)
        Dim placed As New List(Of FamilyInstance)
        transStart("Mark Setout Points")
        myActivate(sym)
        For Each e In items
            Dim k As Integer = If(frm.cbFirstIsMajor.Checked, 0, 1)
            For Each p In setoutPoints(e)
                Dim m = MYactiveDoc.doc.Create.NewFamilyInstance(p, sym, Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                GetSetParVal(m, "Mark", label(n, k))
                placed.Add(m)
                k += 1
            Next
            n += 1
        Next
        transStop()
        Return updateCoordinates(placed)
    End Function

    ' Numbers the markers again from the start number, in the order of their marks: each major point (a mark
    ' without ".") then its minor points.
    Private Function renumber() As String
        Dim all = markers()
        Dim majorOf = Function(m As FamilyInstance) GetSetParVal(m, "Mark").Split("."c)(0)
        Dim n As Integer = Val(frm.tbStartNo.Text)
        transStart("Renumber Setout Points")
        For Each grp In all.GroupBy(majorOf).ToList()
            Dim k As Integer = 1
            For Each m In grp.OrderBy(Function(x) GetSetParVal(x, "Mark").Contains("."))
                Dim isMajor = Not GetSetParVal(m, "Mark").Contains(".")
                GetSetParVal(m, "Mark", If(isMajor, label(n), label(n, k)))
                If Not isMajor Then k += 1
            Next
            n += 1
        Next
        transStop()
        Return updateCoordinates(all)
    End Function

    ' Writes each marker's project coordinates (in project units) into its coordinate parameters.
    Private Function updateCoordinates(marks As List(Of FamilyInstance)) As String
        Dim tr = GetProjectLocationTransform(MYactiveDoc.doc)
        Dim log As String = ""
        transStart("Setout Coordinates")
        For Each m In marks
            Dim p = tr.OfPoint(DirectCast(m.Location, LocationPoint).Point)
            Dim v = {p.X, p.Y, p.Z}.Select(Function(d) unitsNativetoProjDisplay(d, Nothing, 0)).ToArray()
            For i = 0 To 2
                GetSetParVal(m, coordPars(i), v(i))
            Next
            log &= m.Id.ToString & "{" & GetSetParVal(m, "Mark") & "{" & String.Join("{", v) & "}"
        Next
        transStop()
        Return log
    End Function

    ' Places markers at the rows of the import workbook that hold X, Y and Z; a row's code (fourth column) picks
    ' the family and type that the mapping workbook gives for it (code, family, type), else the marker family.
    Private Function importPoints() As String
        Dim rows As String(,) = ExcelRead(frm.tbImportFile.Text)
        If rows Is Nothing Then Return ""
        Dim map As New Dictionary(Of String, String())
        If IO.File.Exists(frm.tbMapFile.Text) Then
            Dim m As String(,) = ExcelRead(frm.tbMapFile.Text)
            For r = 0 To m.GetUpperBound(0)
                If m.GetUpperBound(1) >= 2 Then map(m(r, 0)) = {m(r, 1), m(r, 2)}
            Next
        End If
        Dim sym = markerSymbol()
        If sym Is Nothing Then Return ""
        Dim tr = If(frm.rbSurvey.Checked, GetProjectLocationTransform(MYactiveDoc.doc).Inverse, Transform.Identity)
        Dim origin As XYZ = Nothing
        Dim n As Integer = Val(frm.tbStartNo.Text)
        Dim placed As New List(Of FamilyInstance)
        transStart("Import Setout Points")
        For r = 0 To rows.GetUpperBound(0)
            If rows.GetUpperBound(1) < 2 OrElse Not (IsNumeric(rows(r, 0)) And IsNumeric(rows(r, 1)) And IsNumeric(rows(r, 2))) Then Continue For
            Dim p = tr.OfPoint(New XYZ(unitsProjtoNative(rows(r, 0)), unitsProjtoNative(rows(r, 1)), unitsProjtoNative(rows(r, 2))))
            If frm.cbFirstAsOrigin.Checked Then
                If origin Is Nothing Then origin = p
                p = p.Subtract(origin)
            End If
            Dim s As FamilySymbol = sym
            Dim code = If(rows.GetUpperBound(1) >= 3, rows(r, 3), "")
            If map.ContainsKey(code) Then
                Dim ms As FamilySymbol = Nothing
                loadZentaDexFamily(map(code)(0), frm.tbFamFolder.Text, map(code)(1), ms, Nothing, True)
                If ms IsNot Nothing Then s = ms
            End If
            myActivate(s)
            Dim mk = MYactiveDoc.doc.Create.NewFamilyInstance(p, s, Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
            GetSetParVal(mk, "Mark", label(n))
            placed.Add(mk)
            n += 1
        Next
        transStop()
        Return updateCoordinates(placed)
    End Function

    ' The coordinate parameters, added to the shared parameter file and to the generic models.
    Private Sub addCoordinateParameters()
        Dim cats = MYactiveDoc.doc.Application.Create.NewCategorySet()
        cats.Insert(MYactiveDoc.doc.Settings.Categories.Item(BuiltInCategory.OST_GenericModel))
        transStart("Setout Parameters")
        For Each p In coordPars
            ParameterChkAddSharedParamToFileForge(p, "ZentaDex", False, True, SpecTypeId.String.Text)
            ParameterAssociateToCategories(ParameterGetSharedDefinition(p), cats, True)
        Next
        transStop()
    End Sub

End Class
