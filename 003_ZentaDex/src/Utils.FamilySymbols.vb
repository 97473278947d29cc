' Shared helpers that find Revit families, family types (symbols), family instances, subcategories
' and family parameters, plus helpers for file names, file listings, file details and preview
' icons. Most lookups build a FilteredElementCollector and compare element names, some ignoring
' case and some exact, and several fall back to MYactiveDoc.doc when no document is passed.
' placeMarkerInView chains several helpers: it loads a family through loadZentaDexFamily, takes
' the first symbol from getFamilySymbols and places an instance in the view inside a transaction
' it opens only when none is already open. The two icon helpers encode a bitmap source as a
' temporary JPEG and read it back as a System.Drawing.Bitmap. Many failures are shown with MsgBox
' and answered with Nothing rather than thrown.
Imports System.IO
Imports Autodesk.Revit.DB
Imports ZentaDex.Classes
Imports System.Windows.Media.Imaging

Partial Public Class Utils

    ''' <summary>
    ''' Matches the family name without case. A blank fType returns the family's first symbol
    ''' without activating it. Otherwise symbols are tried in order, and the first exact or, with
    ''' beginsWith, prefix match is returned, activated when activate is True. Nothing comes back
    ''' when no family or symbol matches.
    ''' </summary>
    Public Shared Function getFamilybyNameandType(ByVal fName As String, Optional fType As String = Nothing, Optional ByVal beginsWith As Boolean = False,
                                                  Optional ByVal activate As Boolean = True) As FamilySymbol
        Dim allFamilySymbols As List(Of ElementId)
        If String.IsNullOrWhiteSpace(fName) Then Return Nothing
        Dim elementListCollector As New FilteredElementCollector(MYactiveDoc.doc)
        Dim elementClassFilter As New ElementClassFilter(GetType(Family))
        elementListCollector.WherePasses(elementClassFilter)
        Dim elementList As ICollection(Of Autodesk.Revit.DB.Element) = elementListCollector.ToElements
        ' fType is lowercased once here so it can be compared with each symbol.Name.ToLower below,
        ' while fName is lowercased on every family tested; every family whose name matches
        ' ignoring case is scanned in turn.
        If Not fType Is Nothing Then fType = fType.ToLower
        For Each memItem As Family In elementList
            If memItem.Name.ToLower = fName.ToLower Then
                allFamilySymbols = memItem.Symbols
                Dim symbol As FamilySymbol
                For Each chkID As ElementId In allFamilySymbols
                    ' A failure while getting or testing one symbol shows its integer id and moves
                    ' on to the next symbol, so one bad id does not stop the search.
                    Try
                        symbol = chkID.myGetElement(Nothing)
                        If String.IsNullOrWhiteSpace(fType) Then
                            Return symbol
                        Else
                            ' The exact and prefix tests run on each symbol in turn, so with
                            ' beginsWith an earlier prefix match is returned ahead of a later
                            ' exact match.
                            If symbol.Name.ToLower = fType Then
                                If activate Then symbol.myActivate()
                                Return symbol
                            Else
                                If beginsWith = True Then
                                    ' IndexOf = 0 means the lowered name starts with fType, e.g.
                                    ' fType "Door" becomes "door" and matches a symbol named "Door
                                    ' 900".
                                    If symbol.Name.ToLower.IndexOf(fType) = 0 Then
                                        If activate Then symbol.myActivate()
                                        Return symbol
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox("Unhandled ID : " & chkID.IntegerValue.ToString)
                    End Try
                Next
            End If
        Next
        Return Nothing
    End Function

    ' Category
    Public Shared Function getFamilyCat(Optional catName as String = "", Optional subcat as String ="", Optional updcatvals as String(,) = nothing,
                                        Optional ml as integer = 0, optional localDoc as Document = nothing) As Category


        ' Works only on a family document; for a project document the result is Nothing.
        If localDoc is nothing then localdoc = MYactiveDoc.doc
        If Not localDoc.IsFamilyDocument Then Return Nothing

        ' The family's own category is the starting point and is returned as is when subcat is
        ' blank or equal to catName.
        Dim rcat as Category = localDoc.OwnerFamily.FamilyCategory
        if subcat = catName or subcat = "" then Return rcat
        if subcat = "" and catName = "" then Return rcat

        ' A "Category:Sub" value switches to the named category when its first part differs from
        ' catName ignoring case, e.g. subcat "Doors:Frame" with catName "Windows" looks up "Doors"
        ' through getCat and then searches for "Frame"; any parts after the second are dropped.
        If subcat.Contains(":") Then
            Dim sc() = subcat.Split(":")
            If Not sc(0).ToLower = catName.ToLower Then
                rcat = getCat(sc(0), "", localDoc, BuiltInCategory.INVALID)
                catname = sc(0)
                subcat = sc(1)
            Else
                subcat = sc(1)
            End If
        End If

        Dim desirsubcat as Category = Nothing
        ' The subcategory is looked up by name in the chosen category; desirsubcat stays Nothing
        ' when it is absent.
        if rcat.SubCategories.Contains(subcat) then desirsubcat = rcat.SubCategories(subcat)
        ' With no update table an existing subcategory is returned without changes.
        IF desirsubcat IsNot Nothing andALso updcatvals is Nothing then Return desirsubcat
        ' With an update table, row ml feeds the subcategory: columns 3–5 go to assRGB, 6–7 to
        ' assLineWeights, 8 to assLinePattern and 9 names a material.
        If updcatvals IsNot Nothing AndAlso rcat.CanAddSubcategory Then
            ' A missing subcategory is created first, so existing and new subcategories get the
            ' same updates.
            if desirsubcat is nothing then desirsubcat = localDoc.Settings.Categories.NewSubcategory(rcat, subcat)
            assRGB(localDoc, desirsubcat, updcatvals(ml, 3), updcatvals(ml, 4), updcatvals(ml, 5))
            assLineWeights(localDoc, desirsubcat, updcatvals(ml, 6), updcatvals(ml, 7))
            assLinePattern(localDoc, desirsubcat, updcatvals(ml, 8))
            ' A material is set only when column 9 is neither "None" nor empty; getsetMat is
            ' passed True for its last argument.
            If Not updcatvals(ml, 9) = "None" And Not updcatvals(ml, 9) = "" Then
                desirsubCat.Material = getsetMat(updcatvals(ml, 9), localDoc, True)
            End If
            Return desirsubcat
        End If

        ' Reached when the subcategory is missing and no update table was given, or when the
        ' category cannot take subcategories.
        Return Nothing

    End Function

    ' Misc
    Public Shared Function getFamilyInstanceOfFamilyType(familySym As FamilySymbol, Optional localDoc As Document = Nothing) _
        As FamilyInstance
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Retrieves the first instance found of the type
        Dim fiCheck As New FamilyInstanceFilter(localDoc, familySym.Id)
        Dim Collector As New FilteredElementCollector(localdoc)
        ' FirstElement gives Nothing when no instance of the symbol exists; otherwise the first
        ' match is returned as a FamilyInstance.
        Return Collector.WherePasses(fiCheck).FirstElement
    End Function

    'FamilyInstance
    Public Shared Function getFamilyInstances(doc As Autodesk.Revit.DB.Document, v As Autodesk.Revit.DB.View,
                                              fs As Autodesk.Revit.DB.FamilySymbol) _
        As List(Of FamilyInstance)
        Dim elementClassFilter As New ElementClassFilter(GetType(FamilyInstance))
        Dim elementListCollector As New FilteredElementCollector(doc)
        ' With a view the collector sees only the elements visible in that view; without one it
        ' covers the whole document.
        If Not v Is Nothing Then _
            elementListCollector = New FilteredElementCollector(doc, v.Id)

        elementListCollector.WherePasses(elementClassFilter)
        Dim elementList As ICollection(Of Autodesk.Revit.DB.Element) = elementListCollector.ToElements
        Dim fil As New List(Of FamilyInstance)
        ' A Nothing symbol gives an empty list straight away.
        If fs Is Nothing Then Return fil
        For Each feb As FamilyInstance In elementList
            If fs Is Nothing Then
                fil.Add(feb)
            Else
                ' Instances are matched by the ElementId of their symbol.
                If feb.Symbol.Id.Equals(fs.Id) Then fil.Add(feb)
            End If
        Next
        Return fil
    End Function

    Public Shared Function getFamilyInstancesOfFamilyType(familySym As FamilySymbol, Optional localDoc As Document = Nothing) _
        As List(Of FamilyInstance)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Retrieves all instances of a family type
        Dim fiCheck As New FamilyInstanceFilter(localDoc, familySym.Id)
        Dim Collector As New FilteredElementCollector(localDoc)
        ' WherePasses applies the filter to Collector itself, so the loop below enumerates only
        ' instances of familySym.
        Collector.WherePasses(fiCheck).ToElements()
        Dim collection As List(Of FamilyInstance) = New List(Of FamilyInstance)

        For Each element As Element In Collector
            collection.Add(TryCast(element, FamilyInstance))
        Next

        Return collection
    End Function

    'Parameters

    Public Shared Function getAllUsedFamilyTypeCategories(ByVal famdoc As Document) As List(Of Category)
        If Not famdoc.IsFamilyDocument Then Return Nothing
        Dim rval As New List(Of Category)
        For Each fP As FamilyParameter In getAllFamilyParameters(famdoc)
            ' Only parameters whose data type is a built-in category id are kept; these hold a
            ' reference to a nested family type.
            If Not Category.IsBuiltInCategory(fP.Definition.GetDataType) Then Continue For
            Dim fm As FamilyManager = famdoc.FamilyManager
            ' Each family type is read for this parameter, so a nested type chosen in any type of
            ' the family is counted.
            Dim iterator As FamilyTypeSetIterator = fm.Types.ForwardIterator()
            iterator.Reset()
            While iterator.MoveNext
                Dim famtype As FamilyType = iterator.Current
                ' A value that does not resolve to a FamilySymbol is skipped.
                Dim nestedSym As FamilySymbol = TryCast(famtype.AsElementId(fP).myGetElement(famdoc), FamilySymbol)
                If nestedSym Is Nothing Then Continue While
                Dim bic As Category = nestedSym.Family _
                    .FamilyCategory
                ' myContains keeps each category once in the result.
                If Not rval.myContains(bic) Then rval.Add(bic)
            End While
        Next

        Return rval
    End Function

    Public Shared Function getAllFamilyParameters(ByVal famdoc As Document) As List(Of FamilyParameter)
        ' Nothing for project documents; an empty list for a family with no parameters.
        If Not famdoc.IsFamilyDocument Then Return Nothing
        Dim rlist As New List(Of FamilyParameter)
        For Each fp As FamilyParameter In famdoc.FamilyManager.Parameters
            rlist.Add(fp)
        Next
        Return rlist
    End Function

    Public Shared Function getFamilyParameter(ByVal pName As String, ByVal famParas As FamilyParameterSet,
                                              Optional RepNull As Boolean = False) As FamilyParameter
        For Each fp As FamilyParameter In famParas
            ' The name test is exact and case-sensitive, the first match wins, and Nothing comes
            ' back when no parameter matches.
            If pName = fp.Definition.Name Then Return fp
        Next
        Return Nothing
    End Function

    Public Shared Function getFamilysbyName(ByVal fName As String, Optional wild As Boolean = False) As List(Of Family)
        ' A blank name gives Nothing, whereas a name that matches no family gives an empty list.
        If String.IsNullOrWhiteSpace(fName) Then Return Nothing
        Dim elementListCollector As New FilteredElementCollector(MYactiveDoc.doc)
        Dim elementClassFilter As New ElementClassFilter(GetType(Family))
        elementListCollector.WherePasses(elementClassFilter)
        Dim elementList As ICollection(Of Autodesk.Revit.DB.Element) = elementListCollector.ToElements
        Dim rval As New List(Of Family)
        fName = fName.ToLower
        For Each memItem As Family In elementList
            If Not wild Then
                If memItem.Name.ToLower = fName Then rval.Add(memItem)
            Else
                ' With wild the lowered name only has to appear anywhere, e.g. "door" matches
                ' "Single Door Frame".
                If memItem.Name.ToLower.Contains(fName) Then rval.Add(memItem)
            End If
        Next
        Return rval
    End Function

    Public Shared Function GetProjectLocationTransform(doc As Document) As Transform
        ' Family documents have no project location, so they get the identity transform.
        If doc.IsFamilyDocument Then Return Transform.Identity

        'For setting out points in project files
        Dim startProjectPosition As ProjectPosition = doc.ActiveProjectLocation.GetProjectPosition(XYZ.Zero)

        'Establish translation and rotation
        Dim translation__1 As Transform

        ' The project position of the internal origin supplies the east/west, north/south and
        ' elevation offsets.
        translation__1 =
            Transform.CreateTranslation(New XYZ(startProjectPosition.EastWest,
                                                startProjectPosition.NorthSouth,
                                                startProjectPosition.Elevation))

        Dim rotateZ As Transform = Transform.CreateRotationAtPoint(XYZ.BasisZ, startProjectPosition.Angle, XYZ.Zero)
        ' Multiply applies rotateZ first and the translation second, so a point is turned about
        ' the origin by the project angle and then shifted by the offsets.
        Return translation__1.Multiply(rotateZ)

    End Function

    Public Shared Function placeMarkerInView(p As Autodesk.Revit.DB.XYZ, v as Autodesk.Revit.DB.View) As FamilyInstance

        Dim localDoc = MyActiveDoc.doc
        Dim TPos As Transform = Utils.GetProjectLocationTransform(localDoc)
        ' The transaction is started only when the document is not already modifiable, and it is
        ' committed or rolled back only if it was started here, so a caller's open transaction is
        ' left to the caller.
        Dim tA As New Transaction(v.Document, "PlaceMarker")
        If Not v.Document.IsModifiable Then tA.Start

        Dim nfamsym = "setoutpoint2d"
        Dim fd = "c:\temp"
        Dim fSymbol As FamilySymbol = Nothing
        Dim checksuffixisrfa As Boolean = False
        Dim ReloadIfInUse = True
        Dim suppFName As String = Nothing
        Dim suppFPath As String = Nothing

        ' The family "setoutpoint2d" is requested from the folder "c:\temp" through
        ' loadZentaDexFamily.
        Dim aFamily As Autodesk.Revit.DB.Family = loadZentaDexFamily(nfamsym, fd, Nothing, fSymbol,
                                                                    Nothing, checksuffixisrfa, ReloadIfInUse, suppFName,
                                                                    suppFPath, False, True)

        ' A family that cannot be loaded shows a message and undoes any transaction opened here
        ' before returning Nothing.
        If aFamily Is Nothing Then
            MsgBox("c:\temp\setoutpoint2d.rfa not found")
            If tA.HasStarted Then tA.RollBack
            Return Nothing
        End If

        Dim familysymbolList = getFamilySymbols(aFamily)
        ' The first symbol of the family is placed at p as a view-specific instance in v.
        Dim nfi = localDoc.Create.NewFamilyInstance(p, familysymbolList.First, v)


        If tA.HasStarted Then tA.Commit
        Return nfi
    End Function

    Public Shared Function getFamilySymbols(family As Family) As List(Of FamilySymbol)
        Dim sIDs As ISet(Of ElementId) = family.GetFamilySymbolIds()
        Dim familysymbolList As New List(Of FamilySymbol)
        Dim sym As FamilySymbol
        For Each sID As ElementId In sIDs
            Try
                ' Each symbol is fetched from the family's own document; an id that cannot be
                ' fetched or cast shows a message and is skipped.
                sym = family.Document.GetElement(sID)
                familysymbolList.Add(sym)
            Catch ex As Exception
                MsgBox("Unhandled ID : " & sID.IntegerValue.ToString)
            End Try
        Next
        Return familysymbolList
    End Function

    Public Shared Function getFamilySymbols(ByVal familyName As String, ByVal doc As Document, ByVal loadIt As Boolean,
                                            Optional name As String = Nothing) As FamilySymbol()

        ' The family name must match exactly, including case.
        Dim fam As Family = TryCast(New FilteredElementCollector(doc).OfClass(GetType(Family)) _
                                .FirstOrDefault(Function(f) f.Name = familyName), Family)
        Do While True
            Dim arr As FamilySymbol()
            If fam Is Nothing Then
                If loadIt Then
                    Dim fSymbol As FamilySymbol = Nothing
                    Dim suppFName As String = Nothing
                    Dim suppFPath As String = Nothing

                    fam = loadZentaDexFamily(familyName, Nothing, Nothing, fSymbol,
                                                Nothing, False, True, suppFName, suppFPath, False, True)
                    ' loadIt is cleared before the loop repeats, so at most one load is tried; if
                    ' the family is still missing on the second pass, Nothing is returned.
                    loadIt = False
                    Continue Do
                End If
                Return Nothing

            End If
            ' A blank name returns every symbol in an array sized to fam.Symbols.Count.
            If String.IsNullOrWhiteSpace(name) Then
                arr = New FamilySymbol(fam.Symbols.Count - 1) {}
                Dim i As Integer = 0

                For Each es As ElementId In fam.Symbols
                    Dim thisSymbol As FamilySymbol = CType(es.myGetElement(Nothing), FamilySymbol)
                    arr(i) = thisSymbol
                    i = i + 1
                Next
                Return arr
            End If
            Dim symbs As New List(Of FamilySymbol)
            For Each es As ElementId In fam.Symbols
                Dim thisSymbol As FamilySymbol = CType(es.myGetElement(Nothing), FamilySymbol)
                ' Otherwise only symbols whose name equals name exactly are kept, which can leave
                ' an empty array.
                If thisSymbol.Name = name Then symbs.Add(thisSymbol)
            Next
            Return symbs.ToArray

        Loop

    End Function


    ''' <summary>
    ''' The result is an Object: usually a List(Of FamilySymbol), but a single FamilySymbol when
    ''' exact finds a match, so callers must check the type.
    ''' </summary>
    Public Shared Function getFamilySymbolSet(ByVal fam As Family, Optional namecontains As String = Nothing,
                                               Optional ByVal exact As Boolean = False) As Object

        Dim rlist As New List(Of FamilySymbol)
        Dim localdoc As Document = fam.Document
        For Each sID As ElementId In fam.GetFamilySymbolIds
            ' With no filter text every symbol of the family is added.
            If namecontains Is Nothing Then
                rlist.Add(sID.myGetElement(Nothing))
            Else
                Dim chkfs As FamilySymbol = localdoc.GetElement(sID)
                If Not exact Then
                    ' The non-exact test ignores case and looks for the text anywhere in the
                    ' symbol name.
                    If chkfs.Name.ToLower.Contains(namecontains.ToLower) Then rlist.Add(chkfs)
                Else
                    ' The exact test is case-sensitive and returns on the first hit; with no hit
                    ' the loop ends and an empty list is returned.
                    If chkfs.Name.Equals(namecontains) Then Return chkfs
                End If
            End If
        Next

        Return rlist
    End Function

    ''' <summary>
    ''' The result is the whole FamilyTypeSet, or with first the first FamilyType; it is Nothing for
    ''' a project document or a family with no types.
    ''' </summary>
    Public Shared Function getFamilyTypes(ByRef familydoc As Document, Optional ByVal first As Boolean = False) As Object
        If familydoc.IsFamilyDocument = False Then Return Nothing

        Dim famTypeSet As FamilyTypeSet = familydoc.FamilyManager.Types
        If Not first Then
            Return famTypeSet
        Else
            ' The iterator is reset and advanced once so that Current points at the first type.
            Dim iterator As FamilyTypeSetIterator = famTypeSet.ForwardIterator()
            iterator.Reset()
            If famTypeSet.Size > 0 Then
                iterator.MoveNext()
                Return iterator.Current
            Else
                Return Nothing
            End If
        End If
    End Function

    Public Shared Function getFileNameOrPath(ByVal str As String, Optional ReturnPath As Boolean = False,
                                             Optional ByVal trimFileSuffix As Boolean = False) As String
        ' Example: "C:\a\b.rfa" gives "b.rfa", with ReturnPath it gives "C:\a\" including the
        ' final separator, and with trimFileSuffix it gives "b".
        If str Is Nothing Or str = "" Then Return ""
        Dim LastBSpos As Integer
        If trimFileSuffix Then
            Dim LastDotpos As Integer
            ' With trimFileSuffix, text from the last dot onward is cut first; a string with no
            ' dot comes back unchanged, even when ReturnPath is set.
            LastDotpos = InStrRev(str, ".")
            If LastDotpos = 0 Then Return str
            str = Left(str, LastDotpos - 1)
        End If
        ' Both back and forward slashes count as separators; with neither the string is returned
        ' unchanged.
        LastBSpos = Math.Max(InStrRev(str, "\"), InStrRev(str, "/"))
        If LastBSpos = 0 Then Return str
        If ReturnPath Then
            Return Left(str, LastBSpos)
        Else
            Return Right(str, str.Length - LastBSpos)
        End If
    End Function

    Public Shared Function getFilePreviewIcon(fName As String, Optional pixels As Integer = 64) As System.Drawing.Bitmap
        Dim bms = getBitMapSourceFromFile(fName, pixels)
        Dim filepath As String = Command.artemp & _
            "tmpico.jpg"
        ' FileMode.Create overwrites tmpico.jpg in Command.artemp on each call.
        Dim fs As New FileStream(filepath, FileMode.Create)
        Dim bitM As System.Drawing.Bitmap
        Try
            Dim jpgEncoder As New JpegBitmapEncoder()
            jpgEncoder.QualityLevel = 100

            jpgEncoder.Frames.Add(BitmapFrame.Create(bms))
            jpgEncoder.Save(fs)
            ' The stream is rewound so the JPEG just written can be read back from the same
            ' FileStream.
            fs.Position = 0
            Using img = System.Drawing.Image.FromStream(fs)
                ' The image is copied into a new Bitmap inside Using, so the result no longer
                ' needs the stream, which is closed afterwards.
                bitM = New System.Drawing.Bitmap(img)
            End Using
        Finally
            fs.Close()
            fs.Dispose()
        End Try
        Return bitM

    End Function

    Public Shared Function getFilePreviewIconAsBitMap(ByVal fname As String, iconsize As Integer) As System.Drawing.Bitmap
        If fname Is Nothing Then Return Nothing
        Dim bms = getBitMapSourceFromFile(fname, iconsize)

        ' Same JPEG round trip as getFilePreviewIcon, but the temporary tmpico.jpg goes to
        ' Command.arLogfolder and the encoder's flip and rotation are set to none.
        Dim filepath As String = Command.arLogfolder & _
                                 "tmpico.jpg"

        Dim fs As New FileStream(filepath, FileMode.Create)
        Dim jpgEncoder As New JpegBitmapEncoder()

        jpgEncoder.Frames.Add(BitmapFrame.Create(bms))
        jpgEncoder.FlipHorizontal = False
        jpgEncoder.FlipVertical = False


        jpgEncoder.QualityLevel = 100
        jpgEncoder.Rotation = Rotation.Rotate0

        jpgEncoder.Save(fs)
        fs.Position = 0
        Dim bitM As System.Drawing.Bitmap
        ' As above, the copy lets the returned bitmap outlive the stream closed just below.
        Using img = System.Drawing.Image.FromStream(fs)
            bitM = New System.Drawing.Bitmap(img)
        End Using

        fs.Close()
        fs.Dispose()

        Return bitM
    End Function

    ''' <summary>
    ''' Nothing is returned for a missing folder or for no matches only when quiet is False; when
    ''' quiet is True both give an empty list.
    ''' ignoreWild is a VB Like pattern, and matching file names are left out, e.g. "~*" drops names
    ''' starting with "~".
    ''' </summary>
    Public Shared Function getFiles(ByVal folder As String, Optional ByVal searchFor As String = "*.*",
                                    Optional ByVal cbsubdir As Boolean = True,
                                    Optional ByVal quiet As Boolean = False,
                                    Optional ByVal ignoreWild As String = Nothing) As IO.FileInfo()
        If Not Directory.Exists(folder) Then
            If quiet Then Return New FileInfo() {}
            MsgBox("The folder " & folder & " doesn't exist." & vbLf, , )
            Return Nothing
        End If

        Dim di As New DirectoryInfo(folder)
        Dim so As System.IO.SearchOption = SearchOption.AllDirectories

        ' cbsubdir chooses between searching all subfolders and the top folder only.
        If cbsubdir Then
            so = System.IO.SearchOption.AllDirectories
        Else
            so = System.IO.SearchOption.TopDirectoryOnly
        End If

        Dim fis As FileInfo() = di.GetFiles(searchFor, so)

        ' When quiet is False an empty result shows a message and gives Nothing; when quiet is
        ' True it goes on and comes back as an empty array.
        If fis.Length = 0 And Not quiet Then
            MsgBox("No files in folder " & folder & " criteria " & searchFor & " were found.", , )
            Return Nothing
        End If
        ' Files dropped by ignoreWild can leave an empty array, and no message is shown for that.
        If ignoreWild Is Nothing Then Return fis
        Dim lfi As New List(Of FileInfo)
        For Each fi In fis
            If Not fi.Name Like ignoreWild Then lfi.Add(fi)
        Next
        Return lfi.ToArray
    End Function

    Public Shared Function getFileSizeandWriteTime(ByVal fullPath As String) As String()
        Dim rval(1) As String
        If Not IO.File.Exists(fullPath) Then
            rval(0) = "File not found"
            rval(1) = ""
            Return rval
        End If
        Dim fi As New FileInfo(fullPath)
        ' Size is given in megabytes (1024^2 bytes) with three decimals, e.g. 1,572,864 bytes
        ' gives "1.500".
        rval(0) = (fi.Length / 1024 ^ 2).ToString("F3")
        ' hh is the 12-hour clock and no AM/PM marker is added, so 14:05 shows as 02:05.
        rval(1) = fi.LastWriteTime.ToString("dd/MM/yyyy hh:mm")
        Return rval

    End Function

    Public Shared Function getFileSuffix(ByVal str As String) As String
        Dim LastDotpos As Integer
        ' Everything after the last dot is returned, e.g. "a.b.rfa" gives "rfa"; a string with no
        ' dot comes back whole.
        LastDotpos = InStrRev(str, ".")
        If LastDotpos = 0 Then Return str
        Return Right(str, str.Length - LastDotpos)
    End Function

    Public Shared Function getFileVersion(ByVal filepath As String) As String
        If IO.File.Exists(filepath) Then
            ' ProductVersion comes from the file's version resource and is Nothing when the file
            ' has none; a missing file gives the text "No such file".
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(filepath).ProductVersion
        Else
            Return "No such file"
        End If
    End Function


End Class
