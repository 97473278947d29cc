' Provides shared helpers for an add-in running inside Revit. They write a plain log file and zoom
' to, select and reveal elements in 2D or 3D views. They also save and restore point, integer and
' string settings in the per-user registry store named by Command.registryStore, and build a
' sorted lookup from the material asset library translation file for the current Revit year and
' language. They can also close a window's process. The zoom helpers call each other in a chain:
' zoomToElementsNew calls zoomToAndSelectElements, which calls revealHiddenElementsinView. They
' share the static Command.noGoodView flag, which is cleared after each ShowElements call.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI


Partial Public Class Utils

    ''' <summary>
    ''' Writes one line to a text file through the COM FileSystemObject, returning False when
    ''' nothing was written. Mode 8 in opentextfile is append. Without prompting, a file over
    ''' 1,000,000 bytes is recreated, unless noMaxFileSize is set.
    ''' </summary>
    Public Shared Function writelogold(mess As String, Optional logfile As String = "", Optional NewFile As Boolean = False, Optional ExistPrompt As Boolean = False, Optional noMaxFileSize As Boolean = False) As Boolean
        ' An empty logfile falls back to revit.log inside Command.arLogfolder.
        If logfile = "" Then logfile = Command.arLogfolder & "revit.log"
        Dim returnGo = True
        Dim myFile As Object = Nothing
        Try
            Dim myfileinfo = My.Computer.FileSystem.GetFileInfo(logfile)


            Dim fs = CreateObject("Scripting.FileSystemObject")
            'create a file if it doesn't exist
            If Dir(logfile) = "" Then
                myFile = fs.createtextfile(logfile, True)
            Else
                'prompt the user if you want to overrite an existing file
                If ExistPrompt Then
                    ' With NewFile, answering No writes nothing and jumps to skip, returning
                    ' False.
                    If NewFile Then
                        If MsgBoxResult.Yes = MsgBox("File " & logfile & " exists. Overwrite?", MsgBoxStyle.YesNo) Then
                            myFile = fs.createtextfile(logfile, True)
                        Else
                            returnGo = False
                            GoTo skip
                        End If
                    Else
                        ' Only Yes overwrites; No and Cancel both append.
                        Dim mbr = MsgBox("File " & logfile & " exists. Overwrite (yes), Append (no)?", MsgBoxStyle.YesNoCancel)
                        If MsgBoxResult.Yes = mbr Then
                            myFile = fs.createtextfile(logfile, True)
                        Else
                            myFile = fs.opentextfile(logfile, 8)
                        End If
                    End If
                Else
                    'if the file is larger than 1 meg, erase it and start again
                    'million byes = 1mb
                    If myfileinfo.Length > 1000000 And Not noMaxFileSize Then

                        myFile = fs.createtextfile(logfile, True)
                    Else
                        myFile = fs.opentextfile(logfile, 8)
                    End If
                End If
            End If

            myFile.writeline(mess)
            myFile.close()
        Catch ex As Exception
            ' Any failure closes the file if it was opened, reports the message and returns False.
            If myFile IsNot Nothing Then
                Try
                    myFile.close()
                Catch
                End Try
            End If
            MsgBox("Failed writing " & logfile & " because : " & ex.Message & vbCrLf & "Close the Excel file if you have it open.")
            returnGo = False
        End Try
skip:
        Return returnGo
    End Function
    ''' <summary>
    ''' Shows zoomToForm and acts on each ticked option. 2D zooms in the active view, 3D boxes the
    ''' ids, and 3D isolate boxes and isolates them. Each option adds the view it used to the
    ''' returned list. Cancelling the dialog returns an empty list.
    ''' </summary>
    Public Shared Function zoomToElementsNew(ByVal ids As List(Of ElementId)) As List(Of View)
        Dim zf As New zoomToForm
        Dim goNoBox = True
        Dim returnViews As New List(Of View)

        If zf.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If zf.cb2D.Checked Then
                ' The active view is read before ShowElements because ShowElements may switch to
                ' another view. Both branches below then zoom in whichever view is active
                ' afterwards.
                Dim avo = setActiveView(Nothing, Nothing)
                MYactiveUIDoc.uidoc.ShowElements(ids)
                ' If ShowElements set Command.noGoodView, the flag is reset and the function
                ' returns before any 3D option runs.
                If Command.noGoodView Then
                    Command.noGoodView = False
                    Return returnViews
                End If
                Dim av = setActiveView(Nothing, Nothing)
                If avo.Id.IntegerValue <> av.Id.IntegerValue Then
                    zoomToAndSelectElements(ids.myAsElements(Nothing), av.Id, Nothing, Nothing)
                    returnViews.Add(av)
                    goNoBox = False
                Else
                    zoomToAndSelectElements(ids.myAsElements(Nothing), av.Id, Nothing, Nothing)
                    returnViews.Add(av)
                    goNoBox = False
                End If
            End If
            If zf.cb3d.Checked Then
                returnViews.Add(Isolate3d.boxItemsin3d(ids, False, Nothing, True, 0.1, False, Nothing, False))
                goNoBox = False
            End If
            If zf.cb3DIso.Checked Then
                ' The last argument tells the isolate box whether a plain 3D box was also made
                ' just above.
                returnViews.Add(Isolate3d.boxItemsin3d(ids, True, Nothing, True, 0.1, False, Nothing, zf.cb3d.Checked))
                goNoBox = False
            End If

            ' Plain selection happens only when no zoom option ran, because the zoom paths already
            ' select.
            If zf.cbSelect.Checked And goNoBox Then
                selectElements(ids)
            End If
        End If
        Return returnViews


    End Function

    ''' <summary>
    ''' Zooms the open UI view whose id is viewID to the combined bounding box of eList, selects the
    ''' elements and reveals any hidden ones. It returns True when the zoom centre lands near the
    ''' box centre and False otherwise, boxed as Object. viewID must belong to an open view.
    ''' </summary>
    Public Shared Function zoomToAndSelectElements(eList As List(Of Element),
                                        viewID As ElementId,
                              Optional localDoc As Document = Nothing,
                              Optional ByVal uiDoc As UIDocument = Nothing) As Object

        ' Missing document arguments default to the active document and UI document.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If uiDoc Is Nothing Then uiDoc = MYactiveUIDoc.uidoc

        uiDoc.Selection.SetElementIds(New List(Of ElementId))

        Dim uiViews As List(Of UIView) = uiDoc.GetOpenUIViews()
        Dim v As UIView = Nothing

        For Each openView As UIView In uiViews
            If openView.ViewId = viewID Then
                v = openView
                Exit For
            End If
        Next

        Dim av As Autodesk.Revit.DB.View = v.ViewId.myGetElement(Nothing)

        Dim min As XYZ = Nothing
        Dim max As XYZ = Nothing
        Dim goForIt = True
        Dim eids As New List(Of ElementId)
        ' The first element's box seeds min and max, and Continue For skips adding its id to eids.
        ' Each later box widens min and max through chkMaxMinPts. An element whose bounding box
        ' cannot be read in this view is skipped without notice.
        For Each e In eList
            Try
                If goForIt Then
                    min = e.get_BoundingBox(av).Min
                    max = e.get_BoundingBox(av).Max
                    goForIt = False
                    Continue For
                End If
                chkMaxMinPts(min, max, e.get_BoundingBox(av).Min, e.get_BoundingBox(av).Max)
                eids.Add(e.Id)
            Catch ex As Exception

            End Try
        Next
        uiDoc.Selection.SetElementIds(eids)
        ' Pads the combined box before zooming so the elements are not clipped at the view edge.
        growBox(min, max, 0.3, True, True, 10, 1)
        v.ZoomAndCenterRectangle(min, max) 'zoomToIds orig seems to need this twice. Docs say 100% zoom but not a case.
        v.ZoomAndCenterRectangle(min, max)
        revealHiddenElementsinView(v.ViewId.myGetElement(Nothing), eList)
        ' Compares the midpoint of the resulting zoom corners with the midpoint of the element box
        ' to check the zoom landed on the elements.
        Dim zoomCorners = v.GetZoomCorners
        Dim midZoomPt = XYZMath.FindMidPoint(zoomCorners(0), zoomCorners(1))
        Dim midEleZoomPt = XYZMath.FindMidPoint(min, max)
        Dim rv As Object
        If Not nearlyEquals(midZoomPt, midEleZoomPt, 1000, False, False, -1) Then

            MsgBox("Unable to zoom to selected elements")
            rv = False
        Else
            rv = True
        End If
        ' Zoom corners that coincide mean no usable zoom area, so Revit's own ShowElements is used
        ' instead and noGoodView is cleared.
        If nearlyEquals(zoomCorners.First, zoomCorners.Last, 0.001, False, False, -1) Then
            uiDoc.ShowElements(eList.myToIdList)
            If Command.noGoodView Then
                Command.noGoodView = False
            End If
        End If
        uiDoc.RefreshActiveView()
        Return rv
    End Function
    ''' <summary>
    ''' Selects every element in elist, then deals with those hidden in view av. If all are hidden,
    ''' reveal hidden mode is turned on without asking. If only some are, the user is asked, and on
    ''' Yes the view is revealed and the selection replaced by just the hidden ids. The returned
    ''' value is the default False in every path.
    ''' </summary>
    Public Shared Function revealHiddenElementsinView(av As View, elist As List(Of Element)) As Boolean
        Dim rvBool As Boolean
        'check if elements in list are hidden then give user option to reveal if they want.
        Dim nhidden = 0
        Dim hiddenIds As New List(Of ElementId)
        For Each ele In elist
            If ele.IsHidden(av) Then
                nhidden += 1
                hiddenIds.Add(ele.Id)
            End If
        Next
        selectElementSet(elist.myToIdList)
        If nhidden > 0 Then
            If nhidden = elist.Count Then
                Dim tran2 As New Transaction(av.Document, "RevealHidden")
                Dim needsCommit2 = False
                ' A transaction is started only when the document is not already modifiable. If a
                ' caller already has a transaction open, the view change runs inside it rather
                ' than starting another.
                If Not av.Document.IsModifiable Then
                    tran2.Start()
                    needsCommit2 = True
                End If
                av.EnableRevealHiddenMode()
                If needsCommit2 Then tran2.Commit()
            Else
                If MsgBoxResult.Yes = MsgBox("Selected " & elist.Count & " elements." _
                     & myRepeat(vbCrLf, 2) & "NOTE: " & nhidden & " were hidden. This will require Reveal Hidden." _
                     & myRepeat(vbCrLf, 2) & "Reveal and Select Hidden Elements?",
                     MsgBoxStyle.YesNo) Then
                    Dim tran2 As New Transaction(av.Document, "RevealHidden")
                    Dim needsCommit2 = False
                    If Not av.Document.IsModifiable Then
                        tran2.Start()
                        needsCommit2 = True
                    End If
                    av.EnableRevealHiddenMode()
                    If needsCommit2 Then tran2.Commit()
                    selectElementSet(hiddenIds)
                End If
            End If
        End If
        Return rvBool
    End Function

    ''' <summary>
    ''' Reads (op False) or writes (op True) a point as text "X:Y:Z" under appname and regname. For
    ''' example, point (1.5, 2, 0) is stored as "1.5:2:0" and parsed back by splitting on the
    ''' colons. Stored text without a colon, including an empty default, reads back as the origin.
    ''' </summary>
    Public Shared Sub getSetPtVar(appname As String, ByRef pt As XYZ, regname As String, op As Boolean, Optional defval As String = Nothing)
        ' Any conversion or registry error is swallowed, leaving pt as it was at the failing step.
        On Error Resume Next
        If Not op Then

            'default val was changed to always enforce an object to store with key
            'but if registry isn't cleared then getsetting will load the saved setting
            'then it will load the default.
            'if default is null this is like a new term. clear it out

            Dim tmpVar As String = GetSetting(Command.registryStore, appname, regname, defval)
            ' Writing and parsing both use current-culture number formatting, so values round-trip
            ' only under the same regional settings.
            If tmpVar.Contains(":") Then
                Dim ss = tmpVar.Split(":")
                pt = New XYZ(CDbl(ss(0)), CDbl(ss(1)), CDbl(ss(2)))
            Else
                pt = New XYZ()
            End If
        Else
            Dim tmpVar As String = pt.X & ":" & pt.Y & ":" & pt.Z
            SaveSetting(Command.registryStore, appname, regname, tmpVar)
        End If
    End Sub

    ''' <summary>
    ''' Reads or writes an integer setting. The stored string is converted implicitly on read, and
    ''' text that is not a number leaves vname unchanged because errors are ignored.
    ''' </summary>
    Public Shared Sub getSetIntVar(appname As String, ByRef vname As Integer, regname As String, op As Boolean, Optional defval As Object = "")
        On Error Resume Next
        If Not op Then
            vname = GetSetting(Command.registryStore, appname, regname, defval)
        Else
            SaveSetting(Command.registryStore, appname, regname, vname)
        End If
    End Sub
    ''' <summary>
    ''' Reads or writes a string setting. With toFromNative, the value is stored in native units and
    ''' converted to project display units on read, and back to native units on write. When a
    ''' control is given, the read value is applied to it through checkSetListItem, and the
    ''' control's resulting Text becomes the value returned.
    ''' </summary>
    Public Shared Sub getSetStrVar(appname As String, ByRef vname As Object, regname As String, op As Boolean, Optional defval As Object = "", Optional toFromNative As Boolean = False, Optional item As System.Windows.Forms.Control = Nothing)
        On Error Resume Next
        If Not op Then
            If toFromNative Then
                Dim defstr As String = defval
                Dim tmpVar = unitsNativetoProjDisplay(GetSetting(Command.registryStore, appname, regname, defstr), Nothing, 2)
                vname = tmpVar
            Else
                vname = GetSetting(Command.registryStore, appname, regname, defval)
                If item IsNot Nothing Then
                    formControls.checkSetListItem(item, vname, Nothing, Nothing)
                    vname = item.Text
                End If
            End If
        Else
            ' A Nothing value is stored as an empty string.
            If vname Is Nothing Then vname = ""
            If toFromNative Then
                Dim tmpVar = unitsProjtoNative(vname, Nothing)
                SaveSetting(Command.registryStore, appname, regname, tmpVar)
            Else
                SaveSetting(Command.registryStore, appname, regname, vname)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Shows the calling pattern: op True saves and op False reads back. Because both keys were
    ''' just saved, the defaults "True" and 1 apply only when a key is missing.
    ''' </summary>
    Public Shared Sub getSetVarsExample()
        Dim dummyVar As Integer, tmpVar As Object
        getSetStrVar("xlay", tmpVar, "BatchVariant", True)
        getSetIntVar("xlay", dummyVar, "BatchInteger", True)

        getSetStrVar("xlay", tmpVar, "BatchVariant", False, "True")
        getSetIntVar("xlay", dummyVar, "BatchInteger", False, 1)

    End Sub

    ''' <summary>
    ''' Fills libraryAssetMap once from the material library translation file, unless forceUpdate
    ''' asks for a reload. For example, RevitVersion "24" with English gives the path
    ''' ...\Materials\2024\assetlibrary_base-eng.xlf.
    ''' </summary>
    Public Shared Sub initLibraryAssetNameMap(Optional matlib As String = "assetlibrary_base", Optional forceUpdate As Boolean = False)
        If libraryAssetMap IsNot Nothing And Not forceUpdate Then
            Return
        End If
        Dim strCommon As String = "C:\Program Files (x86)\Common Files\Autodesk Shared\Materials\"
        Dim revitYear As String = "20" & Command.RevitVersion
        Dim appLanguage = MYactiveControlledApp.app.Language
        Dim lang As String
        Select Case appLanguage
            ' Languages not listed, and Unknown, fall back to the English file.
            Case LanguageType.Unknown, LanguageType.English_USA
                lang = "eng"
            Case LanguageType.French
                lang = "FRA"
            Case LanguageType.German
                lang = "DEU"
            Case LanguageType.Italian
                lang = "ITA"
            Case LanguageType.Japanese
                lang = "JPN"
            Case LanguageType.Korean
                lang = "KOR"
            Case LanguageType.Spanish
                lang = "ESP"
            Case LanguageType.Russian
                lang = "RUS"
            Case LanguageType.Chinese_Simplified
                lang = "CHS"
            Case LanguageType.Chinese_Traditional
                lang = "CHT"
            Case LanguageType.Hungarian
                lang = "HUN"
            Case LanguageType.Czech
                lang = "CSY"
            Case LanguageType.Brazilian_Portuguese
                lang = "PTB"
            Case LanguageType.Polish
                lang = "PLK"
            Case LanguageType.Dutch
                lang = "NLD"
            Case Else
                lang = "eng"
        End Select
        Dim localFileName = strCommon & revitYear & "\" & matlib & "-" & lang & ".xlf"

        Dim xreader As New System.Xml.XmlTextReader(localFileName)
        ' A Nothing resolver stops the reader from fetching external resources referenced by the
        ' file.
        xreader.XmlResolver = Nothing
        Dim target As String
        Dim source As String
        Dim sourceId As String

        Dim source_target As New SortedList(Of String, String)
        Dim target_source As New SortedList(Of String, String)
        Dim byId = False
        Try
        While xreader.Read()
            Select Case xreader.NodeType
                Case System.Xml.XmlNodeType.Element
                    Dim xnodeName = xreader.Name
                    ' Only the first attribute of an element is examined, and any element that has
                    ' attributes jumps to labelSkip. So an id is kept only when it is the first
                    ' attribute, and source or target text is read only from elements without
                    ' attributes.
                    If xreader.HasAttributes Then ' Read attributes of Element node (Case 2).
                        While xreader.MoveToNextAttribute()
                            ' Example of reading individual attributes.
                            If xreader.Name = "id" Then
                                sourceId = xreader.Value
                            End If
                            GoTo labelSkip
                        End While
                    End If

                    If xnodeName = "source" OrElse xnodeName = "target" Then
                        ' Moves onto the element's text node so Value holds the trimmed source or
                        ' target text.
                        xreader.Read()
                        If xnodeName = "source" Then
                            source = xreader.Value.Trim
                        ElseIf xnodeName = "target" Then
                            target = xreader.Value.Trim
                            ' A pair is stored only when both texts are non-blank and differ. The
                            ' variables are cleared afterwards so the next source starts fresh.
                            If Not (String.IsNullOrWhiteSpace(source) Or String.IsNullOrWhiteSpace(target)) Then
                                'loads target_source and vice versa.
                                'old 2023.1 library is target source
                                If Not source = target Then
                                    ' byId is never set to True here, so every pair is swapped:
                                    ' the target text becomes the key and the source text the
                                    ' value.
                                    If Not byId Then
                                        Dim x = source
                                        source = target
                                        target = x
                                    End If
                                    If Not source_target.ContainsKey(source) Then
                                        source_target.Add(source, target)
                                    Else
                                        ' A repeated key is stored again with "-" and the current
                                        ' id appended. A further repeat with that same id is
                                        ' dropped.
                                        If Not source_target.ContainsKey(source & "-" & sourceId) Then
                                            source_target.Add(source & "-" & sourceId, target)
                                        End If
                                    End If
                                End If
                                source = Nothing : target = Nothing
                                sourceId = Nothing
                            End If
                        End If
                    End If
            End Select
labelSkip:
        End While
        Finally
            ' The reader is closed even when parsing throws. The exception still propagates, and
            ' libraryAssetMap keeps its previous value.
            xreader.Close()
        End Try

        libraryAssetMap = source_target
    End Sub


    Public Shared Sub KillProcess(ByVal MainWindowHandle As IntPtr, ByVal Caption As String)
        ' this below should clear the previous absolute error.
        ' Raymond Chen has an excellent article on the subject: http://blogs.msdn.com/oldnewthing/archive/2010/10/08/10074020.aspx
        ' but VB.NET's Marshal.GetLastWin32erro gets pissy, you'll need to resort to other means, like those in the article
        SetLastError(0)

        ' I know, MainWindowHandle ordinarily wouldn't be a ByVal, but let's keep this simple. Heh, get it?
        If MainWindowHandle.Equals(IntPtr.Zero) Then MainWindowHandle = FindWindow(Nothing, Caption)
        ' With no handle given, the window is looked up by its caption. If none is found, nothing
        ' happens.
        If Not MainWindowHandle.Equals(IntPtr.Zero) Then
            Dim ProcessID As Integer = Nothing
            ' Fills ProcessID with the id of the process owning the window, leaving it 0 when
            ' there is none.
            GetWindowThreadProcessId(MainWindowHandle, ProcessID)
            If ProcessID = 0 Then ' this will happen if FindWindow worked and the AccLib doesn't live with an underlying process
                ' When no owning process id is found, EndTask closes the window directly, and a
                ' zero return is raised as an ApplicationException.
                If 0 = EndTask(MainWindowHandle) Then ' this performs a clean handled shutdown of proc..
                    Throw New ApplicationException("Failed to close.")
                End If
            Else
                Dim proc As Process = System.Diagnostics.Process.GetProcessById(ProcessID)
                ' Asks the process to close its main window, then refreshes its state. HasExited
                ' is checked straight away with no wait, so a process that does not exit at once
                ' is killed.
                proc.CloseMainWindow()
                proc.Refresh()
                If Not proc.HasExited Then proc.Kill()
            End If
        End If
    End Sub

End Class
