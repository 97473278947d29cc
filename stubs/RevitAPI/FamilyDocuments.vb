' Plain stand-in for the host API's family loading and editing and the placing of families and groups
' (Document.OwnerFamily, LoadFamily, LoadFamilySymbol, EditFamily, PanelTypes, MullionTypes;
' Application.NewFamilyDocument, FamilyTemplatePath; Document.Create.NewFamilyInstance, NewGroup, PlaceGroup,
' NewOpening), written from the plug-in's calls.
' A family file is a model file (ModelFile.vb) of a family document (Document line family=1). Loading one makes a
' Family element that keeps the family document's model-file text (x.famdoc), and a FamilySymbol for each of its
' family types, carrying the types' values of its type parameters; its instance parameters go onto each instance
' placed. EditFamily opens a family document from that text, with the types that the project's symbols hold now.
Namespace Autodesk.Revit.DB

    Partial Public Class Document
        ' The family that a family document defines (its Family element marked x.ownerfamily); made when missing.
        Public ReadOnly Property OwnerFamily As Family
            Get
                If Not IsFamily Then Return Nothing
                Dim f = Store.Values.OfType(Of Family)().FirstOrDefault(Function(x) x.IsOwnerFamily)
                If f Is Nothing Then
                    f = New Family() With {.ElementName = TitleValue}
                    f.SetProp("ownerfamily", True)
                    AddElement(f)
                End If
                Return f
            End Get
        End Property

        Public ReadOnly Property PanelTypes As List(Of PanelType)
            Get
                Return Store.Values.OfType(Of PanelType)().ToList()
            End Get
        End Property

        Public ReadOnly Property MullionTypes As List(Of MullionType)
            Get
                Return Store.Values.OfType(Of MullionType)().ToList()
            End Get
        End Property

        ' ---- loading from a file: False when there is no family file there, or the family is loaded already
        ' and no options (or the options' answer) ask for it again ----

        Public Function LoadFamily(filename As String) As Boolean
            Return LoadFamily(filename, Nothing, Nothing)
        End Function

        Public Function LoadFamily(filename As String, ByRef family As Family) As Boolean
            Return LoadFamily(filename, Nothing, family)
        End Function

        Public Function LoadFamily(filename As String, familyLoadOptions As IFamilyLoadOptions, ByRef family As Family) As Boolean
            Dim fd = FamilyFiles.ReadFamilyFile(filename, Application)
            If fd Is Nothing Then Return False
            Dim loaded As Boolean
            Dim f = LoadFamilyFrom(fd, FamilyFiles.FileTitle(filename), familyLoadOptions, IO.Path.GetFullPath(filename), Nothing, loaded)
            If loaded Then family = f
            Return loaded
        End Function

        Public Function LoadFamilySymbol(filename As String, name As String) As Boolean
            Return LoadFamilySymbol(filename, name, Nothing, Nothing)
        End Function

        Public Function LoadFamilySymbol(filename As String, name As String, ByRef symbol As FamilySymbol) As Boolean
            Return LoadFamilySymbol(filename, name, Nothing, symbol)
        End Function

        Public Function LoadFamilySymbol(filename As String, name As String, familyLoadOptions As IFamilyLoadOptions, ByRef symbol As FamilySymbol) As Boolean
            Dim fd = FamilyFiles.ReadFamilyFile(filename, Application)
            If fd Is Nothing Then Return False
            Dim loaded As Boolean
            Dim f = LoadFamilyFrom(fd, FamilyFiles.FileTitle(filename), familyLoadOptions, IO.Path.GetFullPath(filename), name, loaded)
            If loaded Then symbol = f.SymbolList().FirstOrDefault(Function(s) s.Name = name)
            Return loaded
        End Function

        ' ---- a family document loads its family into another document ----

        Public Function LoadFamily(targetDocument As Document) As Family
            Return LoadFamily(targetDocument, Nothing)
        End Function

        Public Function LoadFamily(targetDocument As Document, familyLoadOptions As IFamilyLoadOptions) As Family
            If Not IsFamily Then Throw New Exceptions.InvalidOperationException("Only a family document loads into another document.")
            Dim loaded As Boolean
            Return targetDocument.LoadFamilyFrom(Me, If(TitleValue <> "", TitleValue, OwnerFamily.Name), familyLoadOptions, PathNameValue, Nothing, loaded)
        End Function

        ' Makes or updates the family of that name from a family document (only the type onlyType, when given).
        Friend Function LoadFamilyFrom(fd As Document, name As String, options As IFamilyLoadOptions, path As String, onlyType As String, ByRef loaded As Boolean) As Family
            loaded = False
            Dim fm = fd.FamilyManager
            Dim types = fm.TypeObjects().Where(Function(t) onlyType Is Nothing OrElse t.Name = onlyType).ToList()
            If onlyType IsNot Nothing AndAlso types.Count = 0 Then Return Nothing
            Dim fam = Store.Values.OfType(Of Family)().FirstOrDefault(Function(f) Not f.IsOwnerFamily AndAlso String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
            Dim overwrite = False
            If fam IsNot Nothing Then
                If options Is Nothing Then Return fam
                Dim inUse = Store.Values.OfType(Of FamilyInstance)().Any(Function(i) i.Symbol IsNot Nothing AndAlso i.Symbol.HostId = fam.Id)
                If Not options.OnFamilyFound(inUse, overwrite) Then Return fam
            Else
                fam = AddElement(New Family() With {.ElementName = name})
            End If
            Dim owner = fd.OwnerFamily
            Dim cat = owner.FamilyCategoryId
            fam.SetProp("familycategory", If(cat = ElementId.InvalidElementId, Nothing, cat))
            fam.SetProp("placement", owner.GetProp("placement"))
            fam.SetProp("famdoc", FamilyFiles.ModelText(fd))
            If path <> "" Then fam.SetProp("path", path)
            Dim current = fm.CurrentType
            fam.SetProp("instparams", String.Join(vbLf, fm.GetParameters().Where(Function(p) p.IsInstance).Select(Function(p) FamilyFiles.InstanceParameterLine(p, current))))
            For Each t In types
                Dim symName = If(t.Name.Trim() = "", name, t.Name)
                Dim sym = fam.SymbolList().FirstOrDefault(Function(s) s.Name = symName)
                Dim isNew = sym Is Nothing
                If isNew Then
                    sym = FamilyFiles.NewSymbolFor(cat)
                    sym.ElementName = symName
                    sym.CategoryId = cat
                    sym.HostId = fam.Id
                    AddElement(sym)
                End If
                For Each p In fm.GetParameters().Where(Function(x) Not x.IsInstance AndAlso x.StorageType <> StorageType.None)
                    Dim def = GetDefinition(p.Name, p.GUID)
                    If isNew OrElse overwrite OrElse sym.Parameter(def) Is Nothing Then sym.PutParameter(def, p.StorageType, t.Value(p), False)
                Next
            Next
            For Each i In Store.Values.OfType(Of FamilyInstance)().Where(Function(x) x.Symbol IsNot Nothing AndAlso x.Symbol.HostId = fam.Id).ToList()
                FamilyFiles.AddInstanceParameters(fam, i)
            Next
            loaded = True
            Return fam
        End Function

        ' ---- editing ----

        ' A family document built from the family's stored document, with a type for each of its symbols.
        Public Function EditFamily(loadedFamily As Family) As Document
            If loadedFamily Is Nothing OrElse loadedFamily.Doc IsNot Me OrElse loadedFamily.IsOwnerFamily OrElse Not loadedFamily.IsEditable OrElse loadedFamily.IsInPlace Then
                Throw New ArgumentException("The family cannot be edited.")
            End If
            If IsModifiable Then Throw New Exceptions.InvalidOperationException("The document has an open transaction.")
            Dim text = loadedFamily.GetProp(Of String)("famdoc", Nothing)
            Dim fd = If(text Is Nothing, New Document(app), FamilyFiles.ReadText(text, app))
            fd.IsFamily = True
            fd.TitleValue = loadedFamily.Name
            fd.PathNameValue = loadedFamily.GetProp(Of String)("path", "")
            Dim owner = fd.OwnerFamily
            owner.ElementName = loadedFamily.Name
            owner.SetProp("familycategory", loadedFamily.GetProp("familycategory"))
            owner.SetProp("placement", loadedFamily.GetProp("placement"))
            Dim fm = fd.FamilyManager
            Dim symbols = loadedFamily.SymbolList()
            For Each s In symbols
                Dim t = If(fm.TypeObjects().FirstOrDefault(Function(x) x.Name = s.Name), fm.AddType(s.Name))
                For Each p In s.Params.Where(Function(x) x.Def.BuiltInParameter = BuiltInParameter.INVALID)
                    Dim fp = If(fm.Parameter(p.Definition.Name), fm.AddStored(p.Definition.Name, p.StorageType, p.Def.SharedGuid))
                    t.Value(fp) = p.Value
                Next
            Next
            If symbols.Count > 0 Then fm.KeepTypes(symbols.Select(Function(s) s.Name))
            fd.Modified = False
            app.DocumentList.Add(fd)
            Return fd
        End Function
    End Class

    ' The model-file side of families: family files, stored family documents, instance parameters.
    Friend Module FamilyFiles
        Friend Function FileTitle(path As String) As String
            Return IO.Path.GetFileNameWithoutExtension(path.Split("\"c, "/"c).Last())
        End Function

        ' The family document in a family file; Nothing when there is none (no file, or not a model file of one).
        Friend Function ReadFamilyFile(path As String, app As ApplicationServices.Application) As Document
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then Return Nothing
            Try
                Dim fd = ModelFile.Read(path, app)
                Return If(fd.IsFamily, fd, Nothing)
            Catch ex As FormatException
                Return Nothing
            End Try
        End Function

        Friend Function ModelText(doc As Document) As String
            Dim tmp = IO.Path.GetTempFileName()
            Try
                ModelFile.Write(doc, tmp)
                Return IO.File.ReadAllText(tmp, Encoding.UTF8)
            Finally
                IO.File.Delete(tmp)
            End Try
        End Function

        ' A document read from model-file text; it has no file.
        Friend Function ReadText(text As String, app As ApplicationServices.Application) As Document
            Dim tmp = IO.Path.GetTempFileName()
            Try
                IO.File.WriteAllText(tmp, text, New UTF8Encoding(False))
                Dim doc = ModelFile.Read(tmp, app)
                doc.PathNameValue = ""
                Return doc
            Finally
                IO.File.Delete(tmp)
            End Try
        End Function

        Friend Function NewSymbolFor(category As ElementId) As FamilySymbol
            Select Case category.IntegerValue
                Case BuiltInCategory.OST_GenericAnnotation : Return New AnnotationSymbolType()
                Case BuiltInCategory.OST_CurtainWallMullions : Return New MullionType()
                Case BuiltInCategory.OST_CurtainWallPanels : Return New PanelType()
            End Select
            Return New FamilySymbol()
        End Function

        ' "<name> TAB <storage number> TAB <shared guid or -> TAB <the current type's value>"
        Friend Function InstanceParameterLine(p As FamilyParameter, current As FamilyType) As String
            Dim v = If(current Is Nothing, Nothing, current.Value(p))
            Dim text = If(TypeOf v Is Double, ModelFile.Num(CDbl(v)), If(v Is Nothing, "", v.ToString()))
            Return String.Join(vbTab, p.Name, CInt(p.StorageType).ToString(CultureInfo.InvariantCulture),
                               If(p.IsShared, p.GUID.ToString(), "-"), text.Replace(vbTab, " ").Replace(vbLf, " "))
        End Function

        ' The family's instance parameters that an instance lacks, with the family's values.
        Friend Sub AddInstanceParameters(fam As Family, fi As FamilyInstance)
            Dim lines = fam.GetProp(Of String)("instparams", "")
            If lines = "" Then Return
            Dim inv = CultureInfo.InvariantCulture
            For Each line In lines.Split(ControlChars.Lf)
                Dim f = line.Split(ControlChars.Tab)
                Dim def = fi.Doc.GetDefinition(f(0), If(f(2) = "-", Guid.Empty, Guid.Parse(f(2))))
                If fi.Parameter(def) IsNot Nothing Then Continue For
                Dim storage = CType(Integer.Parse(f(1), inv), StorageType)
                Dim v As Object = Nothing
                If f(3) <> "" OrElse storage = StorageType.String Then
                    Select Case storage
                        Case StorageType.Double : v = Double.Parse(f(3), inv)
                        Case StorageType.Integer : v = Integer.Parse(f(3), inv)
                        Case StorageType.ElementId : v = New ElementId(Integer.Parse(f(3), inv))
                        Case Else : v = f(3)
                    End Select
                End If
                fi.PutParameter(def, storage, v, False)
            Next
        End Sub

    End Module

    Partial Public Class FamilyManager
        Friend Function AddStored(name As String, storage As StorageType, sharedGuid As Guid) As FamilyParameter
            Dim p = Add(name, Nothing, Nothing, False, sharedGuid)
            p.Data("storage") = CInt(storage)
            Return p
        End Function

        ' Drops the types whose names are not listed.
        Friend Sub KeepTypes(names As IEnumerable(Of String))
            Dim keep = TypeObjects().ToLookup(Function(t) names.Contains(t.Name))
            For Each t In keep(False)
                DropKeys(Function(k) k.StartsWith(t.Key("")))
            Next
            Doc.SetProp("ft.ids", keep(True).Select(Function(t) New ElementId(t.IdNumber)).ToList())
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        ' The host's template library has no place here.
        Public ReadOnly Property FamilyTemplatePath As String
            Get
                ' Revit returns the folder set in its options for family templates; this stub
                ' always gives an empty string, so a path joined onto it is relative to the
                ' working directory.
                Return ""
            End Get
        End Property

        ' A new family document from a template, which is a model file; the template must exist.
        Public Function NewFamilyDocument(templateFileName As String) As DB.Document
            If String.IsNullOrEmpty(templateFileName) OrElse Not IO.File.Exists(templateFileName) Then
                Throw New IO.FileNotFoundException("The family template does not exist.", templateFileName)
            End If
            Dim doc = DB.ModelFile.Read(templateFileName, Me)
            doc.IsFamily = True
            doc.PathNameValue = ""
            doc.TitleValue = "Family" & (DocumentList.Where(Function(d) d.IsFamily AndAlso d.PathName = "").Count() + 1)
            DocumentList.Add(doc)
            Return doc
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class DocumentCreation

        Public Function NewFamilyInstance(location As DB.XYZ, symbol As DB.FamilySymbol, structuralType As DB.Structure.StructuralType) As DB.FamilyInstance
            ' The structural type is not used here, unlike Revit, which gives the new instance
            ' that structural kind, such as beam, column or brace; the same holds for the two
            ' overloads below.
            Return Place(symbol, New DB.LocationPoint(location, 0), Nothing, Nothing, Nothing)
        End Function

        Public Function NewFamilyInstance(location As DB.XYZ, symbol As DB.FamilySymbol, level As DB.Level, structuralType As DB.Structure.StructuralType) As DB.FamilyInstance
            Return Place(symbol, New DB.LocationPoint(location, 0), Nothing, level, Nothing)
        End Function

        Public Function NewFamilyInstance(location As DB.XYZ, symbol As DB.FamilySymbol, host As DB.Element, level As DB.Level, structuralType As DB.Structure.StructuralType) As DB.FamilyInstance
            Return Place(symbol, New DB.LocationPoint(location, 0), host, level, Nothing)
        End Function

        ' In a view: the instance belongs to the view.
        Public Function NewFamilyInstance(origin As DB.XYZ, symbol As DB.FamilySymbol, specView As DB.View) As DB.FamilyInstance
            Return Place(symbol, New DB.LocationPoint(origin, 0), Nothing, Nothing, specView)
        End Function

        Public Function NewFamilyInstance(line As DB.Line, symbol As DB.FamilySymbol, specView As DB.View) As DB.FamilyInstance
            Return Place(symbol, New DB.LocationCurve(line), Nothing, Nothing, specView)
        End Function

        Private Function Place(symbol As DB.FamilySymbol, location As DB.Location, host As DB.Element, level As DB.Level, view As DB.View) As DB.FamilyInstance
            If symbol Is Nothing OrElse symbol.Doc IsNot Doc Then Throw New ArgumentException("The family symbol is not in this document.")
            Dim fi As DB.FamilyInstance
            If TypeOf symbol Is DB.AnnotationSymbolType Then
                fi = New DB.AnnotationSymbol()
            ElseIf TypeOf symbol Is DB.MullionType Then
                fi = New DB.Mullion()
            ElseIf TypeOf symbol Is DB.PanelType Then
                fi = New DB.Panel()
            Else
                fi = New DB.FamilyInstance()
            End If
            fi.ElementName = symbol.Name
            fi.TypeId = symbol.Id
            fi.CategoryId = symbol.CategoryId
            fi.LocationValue = location
            If host IsNot Nothing Then fi.HostId = host.Id
            If level IsNot Nothing Then
                fi.LevelIdValue = level.Id
            ElseIf host IsNot Nothing Then
                fi.LevelIdValue = host.LevelIdValue
            End If
            If view IsNot Nothing Then fi.OwnerViewIdValue = view.Id
            Doc.AddElement(fi)
            Dim fam = symbol.Family
            If fam IsNot Nothing Then DB.FamilyFiles.AddInstanceParameters(fam, fi)
            Return fi
        End Function

        ' A group of the elements, of a new group type; a group of view-specific elements is a detail group in
        ' their view. The group stands at the middle of its members' boxes, at their lowest point.
        Public Function NewGroup(elementIds As ICollection(Of DB.ElementId)) As DB.Group
            Dim members = elementIds.Select(Function(i) Doc.GetElement(i)).Where(Function(e) e IsNot Nothing).ToList()
            If members.Count = 0 Then Throw New ArgumentException("There are no elements to group.")
            Dim detail = members.All(Function(e) e.OwnerViewIdValue <> DB.ElementId.InvalidElementId)
            Dim n = Doc.Elements.OfType(Of DB.GroupType)().Count() + 1
            While Doc.Elements.OfType(Of DB.GroupType)().Any(Function(t) t.Name = "Group " & n)
                n += 1
            End While
            Dim gt = Doc.AddElement(New DB.GroupType() With {.ElementName = "Group " & n})
            If detail Then gt.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_IOSDetailGroups)
            Dim boxes = members.Select(Function(e) e.BoundingBox(Nothing)).Where(Function(b) b IsNot Nothing).ToList()
            Dim at = DB.XYZ.Zero
            If boxes.Count > 0 Then
                at = New DB.XYZ((boxes.Min(Function(b) b.Min.X) + boxes.Max(Function(b) b.Max.X)) / 2,
                                (boxes.Min(Function(b) b.Min.Y) + boxes.Max(Function(b) b.Max.Y)) / 2, boxes.Min(Function(b) b.Min.Z))
            End If
            Dim g = Doc.AddElement(New DB.Group() With {.ElementName = gt.Name, .TypeId = gt.Id, .CategoryId = gt.CategoryId,
                                                       .LocationValue = New DB.LocationPoint(at, 0)})
            If detail Then g.OwnerViewIdValue = members(0).OwnerViewIdValue
            For Each e In members
                e.SetProp("group", g.Id)
            Next
            Return g
        End Function

        ' A copy of a group of the type, with copies of its members, moved to the point.
        Public Function PlaceGroup(location As DB.XYZ, groupType As DB.GroupType) As DB.Group
            Dim source = groupType.Groups.OfType(Of DB.Group)().FirstOrDefault()
            If source Is Nothing Then Throw New ArgumentException("No group of this type is placed to copy.")
            Dim from = If(TryCast(source.Location, DB.LocationPoint)?.Point, DB.XYZ.Zero)
            Dim offset = location - from
            Dim members = source.GetMemberIds()
            Dim g = DB.CopyOf(source, Doc)
            g.Location.Move(offset)
            Dim copies As New Dictionary(Of DB.ElementId, DB.ElementId)
            For Each m In members
                Dim c = DB.CopyOf(Doc.GetElement(m), Doc)
                If c.Location IsNot Nothing Then c.Location.Move(offset)
                c.SetProp("group", g.Id)
                copies(m) = c.Id
            Next
            ' A copied dimension measures the copies of the members it measured.
            For Each c In copies.Values.Select(AddressOf Doc.GetElement).OfType(Of DB.Dimension)()
                c.SetProp("refs", c.IdList("refs").Select(Function(r) If(copies.ContainsKey(r), copies(r), r)).ToList())
            Next
            Return DirectCast(g, DB.Group)
        End Function

        ' An opening in the host; its profile is geometry, which is not kept.
        Public Function NewOpening(host As DB.Element, profile As DB.CurveArray, bPerpendicularFace As Boolean) As DB.Opening
            ' The bPerpendicularFace argument is ignored in this stub, unlike Revit, where it
            ' decides whether the opening cuts square to the host's face or along the profile's
            ' own direction.
            Return Doc.AddElement(New DB.Opening() With {.HostId = host.Id, .LevelIdValue = host.LevelIdValue})
        End Function
    End Class
End Namespace
