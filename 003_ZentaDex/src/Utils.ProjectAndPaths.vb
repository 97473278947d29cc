' Shared helpers on the partial Utils class that read the active Revit model and its surroundings:
' palette colors, installed printers and paper sizes, unit settings, project information,
' parameter bindings, ray-cast references, registry subkeys, library paths, link instances and
' model paths. When no document or application is passed, most methods fall back to the shared
' MYactiveDoc.doc and MYactiveApp.app, so those must be set before such calls. Only the parameter
' helpers change the model, and only when asked to delete. The link and path helpers match
' documents by comparing path or file-name strings.
Imports Drucker = System.Drawing.Printing
Imports System.IO
Imports System.Management
Imports System.Windows.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Microsoft.Win32

Partial Public Class Utils

    ''' <summary>
    ''' Maps an index to a display color. Indexes 0 to 11 give fixed colors; any other index,
    ''' including negatives, gets a random one, so results above 11 differ from call to call.
    ''' </summary>
    Public Shared Function getPrimaryColor(ByVal i As Integer) As Color
        Dim cl As Color

        Select Case i
            Case 0 ' Red
                cl = New Color(255, 0, 0)

            Case 1 ' Green
                cl = New Color(0, 255, 0)

            Case 2 ' Blue
                cl = New Color(0, 0, 255)

            Case 3 ' Yellow
                cl = New Color(255, 255, 0)

            Case 4 ' Magenta
                cl = New Color(255, 0, 255)

            Case 5 ' Cyan
                cl = New Color(0, 255, 255)

            ' Cases 6 to 11 pair a full channel with a half channel (127) to give mixed hues
            ' distinct from the six primaries and secondaries above.
            Case 6
                cl = New Color(255, 127, 0)

            Case 7
                cl = New Color(255, 0, 127)

            Case 8
                cl = New Color(127, 255, 0)

            Case 9
                cl = New Color(0, 255, 127)

            Case 10 'purple
                cl = New Color(127, 0, 255)

            Case 11
                cl = New Color(0, 127, 255)

            Case Else
                ' Rnd with a positive argument returns the next value in [0,1), so each channel
                ' lies between 0 and 255 after CByte's rounding. For example, 0.5 gives 127.5,
                ' which rounds to even and becomes 128.
                cl = New Color(CByte(Rnd(100) * 255), CByte(Rnd(100) * 255), CByte(Rnd(100) * 255))
        End Select

        Return cl
    End Function

    ''' <summary>
    ''' Return a list of strings of installed printer names.
    ''' </summary>
    Public Shared Function getPrinterNames() As List(Of String)
        ' Names come from the Windows printer list of the machine running Revit, not from Revit's
        ' own print setup.
        Dim list As Drucker.PrinterSettings.StringCollection = Drucker.PrinterSettings.InstalledPrinters
        Dim pp As New List(Of String)
        For Each s As String In list
            pp.Add(s)
        Next
        ' Sorting with the default comparer gives callers such as pick lists a stable alphabetical
        ' order.
        pp.Sort()
        Return pp
    End Function

    ''' <summary>
    ''' returns paper size by name
    ''' </summary>
    ''' <param name="pm">The print Manager</param>
    ''' <param name="paperName">Name of the paper size as shown in print dialogue box</param>
    ''' <returns>returns the paper size as passed to PrintSettings class (of revit)</returns>
    Public Shared Function getPrinterPaperSize(ByVal pm As PrintManager, ByVal paperName As String) As PaperSize
        ' Returns the first paper size whose name matches exactly and case-sensitively. When
        ' nothing matches it returns Nothing, which the caller must check.
        For Each ps As PaperSize In pm.PaperSizes
            If ps.Name = paperName Then Return ps
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Without arguments this reads the length unit of the active document. Any other spec, such as
    ''' area, can be passed to get the unit id that the document's format options use for it.
    ''' </summary>
    Public Shared Function getProjectDisplayUnitType(Optional ByVal localDoc As Document = Nothing, Optional ByVal InSpecTypeID As ForgeTypeId = Nothing) As ForgeTypeId
        If InSpecTypeID Is Nothing Then InSpecTypeID = SpecTypeId.Length
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Return localDoc.GetUnits().GetFormatOptions(InSpecTypeID).GetUnitTypeId()
    End Function

    ''' <summary>
    ''' Project documents return their single Project Information element; First throws if the
    ''' collector finds none. Family documents have no such element, so a view stands in. The view
    ''' named "Front" is preferred, then the first view collected, and Nothing is returned if the
    ''' family has no views.
    ''' </summary>
    Public Shared Function GetProjectInfoElem(Optional doc As Document = Nothing, Optional ByRef app As Autodesk.Revit.ApplicationServices.Application = Nothing) As Element
        If doc Is Nothing Then doc = MYactiveDoc.doc
        If app Is Nothing Then app = MYactiveApp.app
        If Not doc.IsFamilyDocument Then
            Dim f1 As New ElementCategoryFilter(BuiltInCategory.OST_ProjectInformation)
            Return New FilteredElementCollector(doc).WherePasses(f1).ToElements().First
        Else
            Dim f1 As New ElementCategoryFilter(BuiltInCategory.OST_Views)
            Dim list As IList(Of Element) = New FilteredElementCollector(doc).WherePasses(f1).ToElements
            Dim retelem As Element = Nothing
            For Each el As Element In list
                If retelem Is Nothing Then retelem = el
                If el.Name = "Front" Then Return el
            Next
            Return retelem
        End If
    End Function

    ''' <summary>
    ''' Return the definition of the parameter by the paramatername or Nothing if not found
    ''' </summary>
    ''' <param name="parName">The name of the parameter</param>
    ''' <param name="delete">if true the parameter will be deleted</param>
    Public Shared Function getProjParameter(ByVal parName As String, Optional ByVal delete As Boolean = False) As Definition
        ' Walks the project's binding map and compares names exactly and case-sensitively. With
        ' delete set, the binding is removed but the definition is still returned. No transaction
        ' is opened here, so a deleting caller needs one already running.
        Dim map As BindingMap = MYactiveDoc.doc.ParameterBindings
        Dim it As DefinitionBindingMapIterator = map.ForwardIterator
        Do While it.MoveNext()
            Dim def As Definition = it.Key
            If def.Name.Equals(parName) Then
                If delete Then map.Remove(def)
                Return def
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' get parameter definition
    ''' </summary>
    ''' <param name="parName">name of parameter</param>
    ''' <param name="delete">if true parameter will be deleted</param>
    ''' <param name="isHidden">is parameter hidden</param>
    Public Shared Function getProjParameterDefinition(ByVal parName As String, Optional ByVal delete As Boolean = False, Optional ByVal isHidden As Boolean = False) As Definition
        ' Family documents look the name up through the FamilyManager. Project documents scan the
        ' binding map instead. In both branches a deletion returns Nothing, so Nothing means
        ' either not found or removed.
        If MYactiveDoc.doc.IsFamilyDocument Then
            Dim fmgr As FamilyManager = MYactiveDoc.doc.FamilyManager
            Dim fpar As FamilyParameter = fmgr.Parameter(parName)
            If fpar Is Nothing Then Return Nothing
            If delete Then
                ' Errors from Start and Commit are swallowed, so the removal is attempted even if
                ' this transaction could not start, for example when another transaction is
                ' already open.
                Using t As New Transaction(MYactiveDoc.doc, "pardelete")
                    Try
                        t.Start()
                    Catch ex As Exception

                    End Try

                    MYactiveDoc.doc.FamilyManager.RemoveParameter(fpar)
                    Try
                        t.Commit()
                    Catch ex As Exception

                    End Try
                    Return Nothing
                End Using
            End If
            Return fpar.Definition
        Else
            Dim map As BindingMap = MYactiveDoc.doc.ParameterBindings
            Dim it As DefinitionBindingMapIterator = map.ForwardIterator
            Do While it.MoveNext()
                Dim def As InternalDefinition = it.Key
                If def.Name.Equals(parName) Then
                    ' A binding is removed when delete is set, or when isHidden is requested and
                    ' the existing definition is visible. Example: isHidden True and Visible True
                    ' removes it and returns Nothing; isHidden True and Visible False returns the
                    ' definition unchanged.
                    If (isHidden And def.Visible) Or delete Then
                        Using t As New Transaction(MYactiveDoc.doc, "pardelete")
                            Try
                                t.Start()
                            Catch ex As Exception

                            End Try

                            map.Remove(def)
                            Try
                                t.Commit()
                            Catch ex As Exception

                            End Try
                            Return Nothing
                        End Using
                    End If
                    Return def
                End If
            Loop
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same lookup as getProjectDisplayUnitType, but it has no defaults. It always reads the active
    ''' document for the spec given.
    ''' </summary>
    Public Shared Function getProjUnits(ByVal specType As ForgeTypeId) As ForgeTypeId
        Dim projectUnits As Units = MYactiveDoc.doc.GetUnits()
        Return projectUnits.GetFormatOptions(specType).GetUnitTypeId()
    End Function

    ''' <summary>
    ''' Return all ReferenceWithContext from elements refered from point in the view 
    ''' </summary>
    ''' <remarks>
    ''' dir 
    ''' 0 up
    ''' 1 down
    ''' 2 horizontally around
    ''' 3 up 45 degrees horizontally around
    ''' 4 down 45 degrees horizontally around
    ''' 5 a specific angle from up to down horizontally around
    ''' </remarks>
    Public Shared Function getRefElementsAtPoint(point As XYZ, view As View, Optional dir As Integer = 0) As List(Of ReferenceWithContext)
        ' Casts rays from point through the view's geometry. Cases 0 and 1 use one vertical ray
        ' each. Cases 2 to 4 cast four rays along the plus and minus X and Y axes. Case 5 and any
        ' unlisted value return Nothing.
        Select Case dir
            Case 0
                Dim rf As List(Of ReferenceWithContext) = New ReferenceIntersector(view).Find(point, New XYZ(0, 0, 1))
                Return rf
            Case 1
                Dim rfd As List(Of ReferenceWithContext) = New ReferenceIntersector(view).Find(point, New XYZ(0, 0, -1))
                Return rfd
            Case 2
                Dim ri As ReferenceIntersector = New ReferenceIntersector(view)
                Dim rf As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(1, 0, 0))
                Dim rfd As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(-1, 0, 0))
                Dim rf1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, 1, 0))
                Dim rfd1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, -1, 0))
                ' Results are merged in the order +X, -X, +Y, -Y, so the combined list is not
                ' sorted by distance.
                Return joinRefWithcontextArrays(joinRefWithcontextArrays(joinRefWithcontextArrays(rf, rfd), rf1), rfd1)
            Case 3
                Dim ri As ReferenceIntersector = New ReferenceIntersector(view)
                ' Equal horizontal and vertical components tilt each direction 45 degrees above
                ' the horizontal. Case 4 below mirrors this with a negative Z.
                Dim rf As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(1, 0, 1))
                Dim rfd As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(-1, 0, 1))
                Dim rf1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, 1, 1))
                Dim rfd1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, -1, 1))
                Return joinRefWithcontextArrays(joinRefWithcontextArrays(joinRefWithcontextArrays(rf, rfd), rf1), rfd1)
            Case 4
                Dim ri As ReferenceIntersector = New ReferenceIntersector(view)
                Dim rf As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(1, 0, -1))
                Dim rfd As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(-1, 0, -1))
                Dim rf1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, 1, -1))
                Dim rfd1 As IList(Of ReferenceWithContext) = ri.Find(point, New XYZ(0, -1, -1))
                Return joinRefWithcontextArrays(joinRefWithcontextArrays(joinRefWithcontextArrays(rf, rfd), rf1), rfd1)
            Case 5
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens every subkey read-only and returns the handles. The caller owns them and should
    ''' dispose them. A key with no subkeys gives an upper bound of -1, so the loop is skipped and
    ''' the list is empty.
    ''' </summary>
    Public Shared Function getRegistrySubKeys(ByVal key As RegistryKey) As IList(Of RegistryKey)
        Dim sKeys As IList(Of RegistryKey) = New List(Of RegistryKey)
        Dim vKeys() As String
        vKeys = key.GetSubKeyNames()
        For indx As Integer = 0 To vKeys.GetUpperBound(0)
            ' OpenSubKey returns Nothing if a subkey cannot be opened, so the list may contain
            ' Nothing entries.
            Dim regsk As RegistryKey = key.OpenSubKey(vKeys(indx), writable:=False)
            sKeys.Add(regsk)
        Next
        Return sKeys
    End Function

    ''' <summary>
    ''' Returns the path where all the Revit libraries are stored
    ''' Revit versions up to 2022 store the library path under metric and imperial path in the file
    ''' %appdata%/Roaming/Autodesk/Revit/Autodesk Revit 20xx/Revit.ini
    ''' Versions from 2023 on no longer have the path set their but set the default depending on the version 
    ''' We can not be sure that they have changed the default path through the option menu
    ''' </summary>
    Public Shared Function getRevitFamilylibraryPath() As String
        ' The lookup order depends on the document's display units. Imperial documents try the
        ' "Metric Library" entry first and then "Imperial Library"; other documents try them the
        ' other way round. When both are missing or blank, "c:\" is returned.
        Dim path As String = Nothing
        If MYactiveDoc.doc.DisplayUnitSystem = DisplayUnit.IMPERIAL Then
            ' TryGetValue leaves path as Nothing when the key is absent, so the IsNullOrWhiteSpace
            ' check covers both a missing entry and a blank one.
            MYactiveApp.app.GetLibraryPaths.TryGetValue("Metric Library", path)
            If String.IsNullOrWhiteSpace(path) Then
                MYactiveApp.app.GetLibraryPaths.TryGetValue("Imperial Library", path)
                If String.IsNullOrWhiteSpace(path) Then
                    Return "c:\"
                Else
                    Return path
                End If
            Else
                Return path
            End If
        Else
            MYactiveApp.app.GetLibraryPaths.TryGetValue("Imperial Library", path)
            If String.IsNullOrWhiteSpace(path) Then
                MYactiveApp.app.GetLibraryPaths.TryGetValue("Metric Library", path)
                If String.IsNullOrWhiteSpace(path) Then
                    Return "c:\"
                Else
                    Return path
                End If
            Else
                Return path
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the first link instance in maindoc whose loaded linked document has the same PathName
    ''' as the element's document. Unloaded links have no link document and are skipped. If none
    ''' match, the result is Nothing.
    ''' </summary>
    Public Shared Function getRevitLinkInstanceOfElement(ByVal ele As Element, ByVal maindoc As Document) As RevitLinkInstance
        Dim fec As New FilteredElementCollector(maindoc)
        Dim c As ElementClassFilter = New ElementClassFilter(GetType(RevitLinkInstance))
        Dim rvt_links As List(Of Element) = fec.WherePasses(c).ToElements()
        For Each e As RevitLinkInstance In rvt_links
            If e.GetLinkDocument IsNot Nothing AndAlso e.GetLinkDocument.PathName = ele.Document.PathName Then
                Return e
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same match as getRevitLinkInstanceOfElement, but it keeps every instance, since one linked
    ''' file can be placed several times. It returns an empty list rather than Nothing when none
    ''' match.
    ''' </summary>
    Public Shared Function getRevitLinkInstancesOfElement(ByVal ele As Element, ByVal maindoc As Document) As List(Of RevitLinkInstance)
        Dim fec As New FilteredElementCollector(maindoc)
        Dim c As ElementClassFilter = New ElementClassFilter(GetType(RevitLinkInstance))
        Dim rvt_links As List(Of Element) = fec.WherePasses(c).ToElements()
        Dim rl As New List(Of RevitLinkInstance)
        For Each e As RevitLinkInstance In rvt_links
            If e.GetLinkDocument IsNot Nothing AndAlso e.GetLinkDocument.PathName = ele.Document.PathName Then
                rl.Add(e)
            End If
        Next
        Return rl
    End Function

    ''' <param name="elin">The element to build the path struture for</param>
    ''' <param name="Loaded">THis is an output parameter, it holds the Loaded status of a linked .rvt element revitlinks that were not loaded do not let us access te coordinate systems</param>
    ''' <returns>returns the absolute path an element is comming from </returns>
    Public Shared Function getRevitPath(ByVal elin As Element, Optional ByRef Loaded As String = "") As String
        ' Finds the absolute path of the Revit link that the element stands for. It scans the
        ' element document's external references for Revit links and compares each file name with
        ' the first part of the element's name.
        Dim ers As IList(Of ElementId) = ExternalFileUtils.GetAllExternalFileReferences(elin.Document)
        Dim er As ExternalFileReference
        ' Link instance names split on ":" into the file name and further parts. For example,
        ' "House.rvt : 2 : location X" gives three parts and keeps "House.rvt ". A name with one
        ' or two parts is replaced by the value of the element's "Name" parameter.
        Dim sa() As String = elin.Name.Split(":"c)
        If UBound(sa) <= 1 Then
            sa(0) = GetSetParVal(elin, "Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        End If
        Dim warning As String = ""

        Try
            For Each el As ElementId In ers
                If ExternalFileUtils.IsExternalFileReference(elin.Document, el) Then
                    er = ExternalFileUtils.GetExternalFileReference(elin.Document, el)
                    If er.ExternalFileReferenceType = ExternalFileReferenceType.RevitLink Then
                        ' Loaded is overwritten for each link examined, so it holds the status of
                        ' the matching link, or of the last link checked if none matched.
                        Loaded = er.GetLinkedFileStatus.ToString
                        Debug.Print(er.PathType.ToString)
                        Dim fn As FilePath = TryCast(er.GetAbsolutePath, FilePath)
                        Dim fp As String = ""
                        If fn IsNot Nothing Then
                            fp = ModelPathUtils.ConvertModelPathToUserVisiblePath(fn)
                            sa(0) = ExtensionsModule.trimEnd(sa(0), " ")
                            ' The comparison ignores case. It uses the trimmed name part and the
                            ' value getFileNameOrPath produces from the full path. A link that
                            ' does not match is skipped.
                            If Not getFileNameOrPath(fp, False, False).ToLower = sa(0).ToLower Then
                                Continue For
                            End If
                            Return fp
                        Else
                            ' Server-hosted links are never returned. Their paths are only
                            ' gathered into a warning, joined with "{" separators, and written to
                            ' the log after the loop.
                            Dim fn1 As ServerPath = TryCast(er.GetAbsolutePath, ServerPath)
                            If fn1 IsNot Nothing Then
                                fp = ModelPathUtils.ConvertModelPathToUserVisiblePath(fn1)
                                warning = warning & elin.Name & "{" & sa(0) & "{" & fp & vbNewLine
                                If fn1.CentralServerPath IsNot Nothing Then
                                    warning = warning & fn1.CentralServerPath & vbNewLine
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the scan. It is shown to the user and logged, and the method then
            ' returns Nothing.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            writelog(ex.Message & vbNewLine & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

        If Not String.IsNullOrWhiteSpace(warning) Then
            writelog(warning, "", False, False, False, False, False, False)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Workshared documents report their central model path rather than the local copy's PathName.
    ''' returnAll gives that full path; otherwise the value comes from getFileNameOrPath(pn, True,
    ''' False). An invalid document gives an empty string.
    ''' </summary>
    Public Shared Function getRevitProjectPath(Optional localdoc As Document = Nothing, Optional returnAll As Boolean = False) As String
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        If localdoc.IsValidObject Then
            Dim pn As String = localdoc.PathName
            If localdoc.IsWorkshared() Then
                pn = ModelPathUtils.ConvertModelPathToUserVisiblePath(localdoc.GetWorksharingCentralModelPath())
            End If
            If returnAll Then Return pn
            Return getFileNameOrPath(pn, True, False)
        End If
        Return ""
    End Function

    Public Shared Function getSchedules(Optional ByVal mustContain As String = Nothing, Optional ByVal localDoc As Document = Nothing, Optional ByVal keySchedules As Boolean = False) As List(Of ViewSchedule)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Collects every View and filters to ViewSchedule in memory, so the name filter below sees
        ' schedules only.
        Dim viewsl As List(Of Element) = (New FilteredElementCollector(localDoc)).OfClass(GetType(View)).ToElements()
        Dim schedules As List(Of Element)
        ' The name filter runs over schedules only. The match is case-sensitive.
        If mustContain IsNot Nothing Then
            schedules = viewsl.Where(Function(x) TypeOf x Is ViewSchedule AndAlso x.Name.Contains(mustContain)).ToList
        Else
            schedules = viewsl.Where(Function(x) TypeOf x Is ViewSchedule).ToList
        End If
        Dim lvs As List(Of ViewSchedule)
        If schedules.Count = 0 Then
            Return New List(Of ViewSchedule)
        End If

        lvs = schedules.Cast(Of ViewSchedule)().ToList()


        ' With keySchedules set, only key schedules are returned. Otherwise all matching schedules
        ' are returned, including key schedules.
        If keySchedules Then
            Dim kvs As New List(Of ViewSchedule)
            For Each s As ViewSchedule In lvs
                If s.Definition.IsKeySchedule Then kvs.Add(s)
            Next
            Return kvs
        Else
            Return lvs
        End If
    End Function

End Class
