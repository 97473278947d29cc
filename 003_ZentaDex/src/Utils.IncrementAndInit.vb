Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Math
Imports System
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports System.IO.File
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Collections
Imports System.Collections.Generic
Imports Shell32
Imports SHDocVw

Partial Public Class Utils
    ''' <summary>
    ''' Increments a label: a number by one, otherwise by its last letter. charUpdateType 0
    ''' carries a Z into the prefix, so "AZ" gives "BA" and "Z" gives "AA". Type 1 increments
    ''' the prefix and puts "a" in place of the Z, so "AZ" gives "Ba". Type 2 shifts every
    ''' letter at once, so "AB" gives "BC" and "ZZ" gives "AAA". s must not be empty, because
    ''' Substring(-1) throws.
    ''' </summary>
    Public Shared Function incNoOrAlpha(ByVal s As String, Optional ByVal charUpdateType As Integer = 0) As String
        If IsNumeric(s) Then
            ' With Option Strict Off the text is converted and added numerically, so "9" gives
            ' "10" and "007" gives "8". Leading zeros are lost.
            Return s + 1
        End If
        Dim strlen As Integer = s.Length
        Dim preStr As String = ""
        If strlen > 1 Then
            preStr = s.Substring(0, (strlen - 1))
        End If
        Dim origStr As String = s
        s = s.Substring(strlen - 1)
        Select Case AscW(s)
            Case 65 To 89, 97 To 121
                ' Type 2 applies only when s has more than one character. A single letter is
                ' incremented the same way under every type.
                If strlen > 1 And charUpdateType = 2 Then
                    Dim incStr As String = ""
                    For i = 0 To strlen - 1
                        incStr = incStr + Chr(AscW(origStr(i)) + If(origStr(i) = "Z"c Or origStr(i) = "z"c, -25, 1))
                    Next
                    Return incStr
                Else
                    Return preStr + Chr(AscW(s) + 1)
                End If
            Case 90, 122
                Select Case charUpdateType
                    Case 0
                        If strlen > 1 Then
                            ' A carry into a prefix that also ends in Z recurses, so "ZZ"
                            ' gives "AAA".
                            Return incNoOrAlpha(preStr, charUpdateType) + Chr(AscW(s) - 25)
                        Else
                            Return Chr(AscW(s) - 25) + Chr(AscW(s) - 25)
                        End If
                    Case 1
                        If strlen > 1 Then
                            ' The prefix is incremented with type 0, so any carry inside it
                            ' follows the type 0 rule.
                            Return incNoOrAlpha(preStr) + "a"
                        Else
                            Return Chr(AscW(s) - 25) + "a"
                        End If
                    Case 2
                        If strlen > 1 Then
                            Dim incStr As String = ""
                            For i = 0 To strlen - 1
                                incStr = incStr + Chr(AscW(origStr(i)) + If(origStr(i) = "Z"c Or origStr(i) = "z"c, -25, 1))
                            Next
                            incStr = incStr + Chr(AscW(s) - 25)
                            Return incStr
                        Else
                            Return Chr(AscW(s) - 25) + Chr(AscW(s) - 25)
                        End If

                End Select
        End Select
        ' Reached when the last character is not an ASCII letter, for example "A9". The input
        ' is returned unchanged.
        Return origStr
    End Function
    Public Shared Function incrementPar(ByRef mypan As FamilyInstance, ByVal par As String, ByVal dist As Double) As Boolean
        If chkParExists(mypan, par) Then
            ' The parameter must hold a value that CDbl can convert. The sum is written back
            ' as text from CStr. Nothing happens when the parameter is absent, and no return
            ' value is set, so the result is always False.
            Dim newParVal As Double = CDbl(GetSetParVal(mypan, par, "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)) + dist
            GetSetParVal(mypan, par, CStr(newParVal), False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False) 'reset the parameter
        End If
    End Function
    Public Shared Function initArray(ByRef arr As String(), Optional val As String = "")
        Dim i, ubounds As Integer
        ubounds = arr.GetUpperBound(0)
        ' Only Nothing entries are filled, and "" is left as is. An empty array has an upper
        ' bound of -1 and is left untouched. The array is changed in place and also returned.
        For i = 0 To ubounds
            If arr(i) Is Nothing Then
                arr(i) = val
            End If
        Next
        Return arr
    End Function
    Public Shared Function initArray(ByRef arr As String(,), Optional val As String = "", Optional onlyNothingVals As Boolean = False)
        For i = 0 To arr.GetUpperBound(0)
            For j = 0 To arr.GetUpperBound(1)
                If onlyNothingVals Then
                    ' Comparing a String to Nothing with = treats Nothing as "", so this
                    ' branch also overwrites empty strings. The one-dimensional overload fills
                    ' only true Nothing entries.
                    If arr(i, j) = Nothing Then
                        arr(i, j) = val
                    End If
                Else
                    arr(i, j) = val
                End If
            Next
        Next
        Return arr
    End Function
    Public Shared Function initCategories() As Boolean
        ' Categories load only once. This returns True when they were already loaded and False
        ' after loading them here.
        If Command.catsInitialised Then Return True
        Dim cats As IList(Of myCatClass) = New List(Of myCatClass)
        Dim filname As String = Command.arData + excelFileName("FamilyCategories")
        Dim catsArr As String(,) = ExcelRead(filname, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
        ' Row 0 is a header. Column 0 holds the ID and column 1 the name. Columns 2 to 6 are
        ' the Arch, Struct, Mech, Elec and Pipe flags, and columns 7 to 11 are the matching
        ' tag flags five columns further on. Column 12 or 13 marks in-place. Only the exact
        ' text "1" sets a flag, and every row needs at least 14 columns.
        For i = 1 To catsArr.GetUpperBound(0)
            Dim cat As New myCatClass
            cat.ID = catsArr(i, 0)
            cat.Name = catsArr(i, 1)
            cat.isTag = False ' initialise
            Dim pos As Integer = 2
            ' A tag column sets both its discipline flag and isTag.
            If catsArr(i, pos) = "1" Or catsArr(i, pos + 5) = "1" Then
                cat.isArch = True
            Else
                cat.isArch = False
            End If
            If catsArr(i, pos + 5) = "1" Then cat.isTag = True 'find test in adjacent cell
            pos = 3
            If catsArr(i, pos) = "1" Or catsArr(i, pos + 5) = "1" Then
                cat.isStruct = True
            Else
                cat.isStruct = False
            End If
            If catsArr(i, pos + 5) = "1" Then cat.isTag = True 'find test in adjacent cell
            pos = 4
            If catsArr(i, pos) = "1" Or catsArr(i, pos + 5) = "1" Then
                cat.isMech = True
            Else
                cat.isMech = False
            End If
            If catsArr(i, pos + 5) = "1" Then cat.isTag = True 'find test in adjacent cell
            pos = 5
            If catsArr(i, pos) = "1" Or catsArr(i, pos + 5) = "1" Then
                cat.isElec = True
            Else
                cat.isElec = False
            End If
            If catsArr(i, pos + 5) = "1" Then cat.isTag = True 'find test in adjacent cell
            pos = 6
            If catsArr(i, pos) = "1" Or catsArr(i, pos + 5) = "1" Then
                cat.isPipe = True
            Else
                cat.isPipe = False
            End If
            If catsArr(i, pos + 5) = "1" Then cat.isTag = True 'find test in adjacent cell
            If catsArr(i, 12) = "1" Or catsArr(i, 13) = "1" Then
                cat.isInPlace = True
            Else
                cat.isInPlace = False
            End If
            cats.Add(cat)
        Next
        ' The previous category list is replaced as a whole.
        Command.myCats = cats
        Return False ' everything OK
    End Function
    Public Shared Function initExcelFileSuffix() As String
        Dim ret As String = ".xlsx" ' the default
        ' Only the presence of useXLS.ini matters; its contents are never read. Command.arData
        ' is joined without a separator, so it must end in one.
        If File.Exists(Command.arData & "useXLS.ini") Then ret = ".xls"
        Return ret
    End Function
    Public Shared Function initTrans(Optional newDoc As Boolean = False) As Boolean
        ' First check to see if the active document is the same as my current MYactiveUIDoc.uidoc.
        ' If the same, then don't need to recreate my transactions.
        If MYactiveDoc.doc.IsValidObject Then ' modified Sep 8, 2023
            Try ' have found that the document may be open but be no longer valid, e.g. can cause error on Dry run from Coordination > Dry Run Revisions
                ' as you cannot set the active document after closing  the view/document.
                ' The error occurs when newDoc is false.
                Dim x As String = MYactiveUIDoc.uidoc.Application.ActiveUIDocument.Document.PathName
                ' The cached document is matched to the active UI document by PathName. A
                ' different path means the commands target a new document.
                If MYactiveDoc.doc.PathName <> x Then
                    newDoc = True
                Else
                    newDoc = False
                End If
            Catch ex As Exception
                ' If reading the path fails, the cached UI document and document are refreshed
                ' from the application's active UI document.
                newDoc = True
                MYactiveUIDoc.uidoc = MYactiveUIDoc.uidoc.Application.ActiveUIDocument    ' these lines will cause an error generally as the view is not being closed
                If MYactiveUIDoc.uidoc IsNot Nothing Then
                    MYactiveDoc.doc = MYactiveUIDoc.uidoc.Document
                End If
            End Try
        Else  ' resets the internal MYactiveDoc.doc to the active document if currently invalid
            MYactiveDoc.doc = MYactiveUIDoc.uidoc.ActiveView.Document ' this always points to the active view document
            newDoc = True
        End If
        If MYactiveUIDoc.uidoc Is Nothing AndAlso MYactiveDoc.doc IsNot Nothing Then
            MYactiveUIDoc.uidoc = New UIDocument(MYactiveDoc.doc) ' reset the ui document
        End If
        ' newDoc now tells me whether a new document is target of commands
        ' if set and subtrans not nothing then commit the current subtrans, rebuild it with the new doc
        ' note that I have not been able to use subtrans yet
        If MYactiveSubTrans.subtrans IsNot Nothing Then
            ' A started subtransaction is committed before the transaction, because Revit
            ' requires a subtransaction to finish before its parent commits. Committing also
            ' forces both objects to be rebuilt, even when the document is unchanged.
            If MYactiveSubTrans.subtrans.GetStatus = TransactionStatus.Started Then
                MYactiveSubTrans.subtrans.Commit()
                newDoc = True
            End If
        End If
        ' if set and trans not nothing then commit the current trans, rebuild it with the new doc
        If MYactiveTrans.trans IsNot Nothing Then
            If MYactiveTrans.trans.GetStatus = TransactionStatus.Started Then
                MYactiveTrans.trans.Commit()
                newDoc = True
            End If
        End If
        ' if a new doc then recreate both transactions
        If newDoc Then
            ' These objects are constructed but not started. A caller must Start them before
            ' changing the document.
            MYactiveTrans.trans = New Transaction(MYactiveDoc.doc)
            MYactiveSubTrans.subtrans = New SubTransaction(MYactiveDoc.doc)
        Else
            ' at beginning both trans and subtrans are nothing so this rebuilds them anyway.
            If MYactiveTrans.trans Is Nothing Then MYactiveTrans.trans = New Transaction(MYactiveDoc.doc)
            If MYactiveSubTrans.subtrans Is Nothing Then MYactiveSubTrans.subtrans = New SubTransaction(MYactiveDoc.doc)
        End If
        Return False
    End Function
    Public Shared Function insertArray(ByVal arr1 As String(,), ByVal arr2 As String(,),
                                       ByVal startReplaceRow As Integer,
                                       ByVal endReplaceRow As Integer) As String(,)
        ' will insert arr2 from the startReplaceRow deleting endReplaceRow - startReplaceRow
        If arr1 Is Nothing Then Return arr2
        ' When either input is Nothing, the other array object is returned itself rather than
        ' a copy.
        If arr2 Is Nothing Then Return arr1
        ' lt is the upper bound of the result, and both replace bounds are inclusive.
        ' Replacing rows 1 to 2 of a 5-row arr1 with a 2-row arr2 gives 4 + 1 - 1 = 4, which
        ' is 5 rows. Passing endReplaceRow = startReplaceRow - 1 inserts without deleting
        ' anything.
        Dim lt As Integer = arr1.GetUpperBound(0) + arr2.GetUpperBound(0) - (endReplaceRow - startReplaceRow)
        ' The result takes the wider of the two column counts. Cells that a narrower source
        ' does not reach stay "" from initArray.
        Dim wd As Integer = Math.Max(arr1.GetUpperBound(1), arr2.GetUpperBound(1))
        Dim arr3 As String(,) = New String(lt, wd) {}
        initArray(arr3, "", False)
        Dim j As Integer = 0
        For i = 0 To startReplaceRow - 1
            For k = 0 To arr1.GetUpperBound(1)
                arr3(j, k) = arr1(i, k)
            Next
            j = j + 1
        Next
        For i = 0 To arr2.GetUpperBound(0)
            For k = 0 To arr2.GetUpperBound(1)
                arr3(j, k) = arr2(i, k)
            Next
            j = j + 1
        Next
        For i = endReplaceRow + 1 To arr1.GetUpperBound(0)
            For k = 0 To arr1.GetUpperBound(1)
                arr3(j, k) = arr1(i, k)
            Next
            j = j + 1
        Next
        Return arr3
    End Function
    Public Shared Function Int2RGB(ByVal ICol As Integer, Optional ByVal splitChar As String = ":", Optional ByRef RGB As Integer() = Nothing) As String
        Dim BinStr As String = padStrNum(Convert.ToString(ICol, 2), 24) ' pad zeros to 24 binary positions

        Dim r, g, b As String
        ' The low byte goes to r, the middle byte to g and the top byte to b, as RGB2Int reads
        ' them back. For example, 1193046 (hex 123456) gives "86:52:18", and RGB receives
        ' {86, 52, 18}.
        r = Right(BinStr, 8)
        b = Left(BinStr, 8)
        ' Mid is 1-based, so position 9 is where the middle byte starts.
        g = Left(Mid(BinStr, 9), 8)
        Dim val As Integer() = New Integer(2) {}
        val(0) = System.Convert.ToInt32(BinaryToBase10(r))
        val(1) = System.Convert.ToInt32(BinaryToBase10(g))
        val(2) = System.Convert.ToInt32(BinaryToBase10(b))
        RGB = val
        Dim retstring As String = BinaryToBase10(r).ToString + splitChar +
            BinaryToBase10(g).ToString + splitChar +
            BinaryToBase10(b).ToString
        Return retstring
    End Function

    ' Invert the current selection for a given view
    Public Shared Function invertSelectionInView(ByVal ss As ElementSet, ByVal view As View) As ElementSet
        ' The collector reads MYactiveDoc.doc, so view must belong to that document. Element
        ' types are excluded from the result.
        Dim collector As New FilteredElementCollector(MYactiveDoc.doc, view.Id) ' Gets elements in the current view

        ' This was replaced in Revit 2015 with Elementsets
        Dim lis As IList(Of ElementId) = New List(Of ElementId)
        For Each el As Element In ss
            lis.Add(el.Id)
        Next
        Dim mylist As IList(Of Element) = If(lis.Count > 0, collector.WhereElementIsNotElementType().Excluding(lis), collector.WhereElementIsNotElementType()).ToElements()
        Dim es As ElementSet = New ElementSet
        For Each el As Element In mylist
            ' Only elements whose runtime type is a subclass are kept. Elements exposed as the
            ' base Element class are dropped.
            If el.GetType <> GetType(Element) Then
                es.Insert(el)
            End If
        Next
        Return es
    End Function
    Public Shared Function invertSelectionInView(ByVal ss As List(Of ElementId), ByVal view As View) As ElementSet
        Dim collector As New FilteredElementCollector(MYactiveDoc.doc, view.Id) ' Gets elements in the current view

        ' This was replaced in Revit 2015 with list of elementids
        Dim lis As IList(Of ElementId) = New List(Of ElementId)
        For Each el As ElementId In ss
            lis.Add(el)
        Next
        Dim mylist As IList(Of Element) = If(lis.Count > 0, collector.WhereElementIsNotElementType().Excluding(lis), collector.WhereElementIsNotElementType()).ToElements()
        Dim es As ElementSet = New ElementSet
        For Each el As Element In mylist
            If el.GetType <> GetType(Element) Then
                es.Insert(el)
            End If
        Next
        Return es
    End Function
    ''' <summary>
    ''' Tests whether the specified view is a 2D one. Notifies user if it is a 3D one.
    ''' </summary>
    ''' <remarks>Use where 3D view is not supported, e.g. when exporting to dwg/dxf.</remarks>
    Public Shared Function is2DView(Optional view As View = Nothing) As Boolean
        If view Is Nothing Then view = MYactiveDoc.doc.ActiveView
        ' Only ThreeD is rejected. Sheets, schedules and every other view type pass as 2D.
        If view.ViewType.ToString = ViewType.ThreeD.ToString Then
            MsgBox("This command cannot be run in a 3D view.")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns true if specified path document is open; otherwise it returns false.
    ''' Note: Difference from revit open document method is that is does not test for middle words in the name.
    ''' </summary>
    ''' <param name="path">The full path of the document.</param>
    ''' <returns></returns>
    Public Shared Function isDocumentOpen(path As String) As Boolean
        Dim myiter = MYactiveApp.app.Documents.ForwardIterator
        myiter.Reset()
        While myiter.MoveNext
            ' Full paths are compared ignoring case. A never-saved document has an empty
            ' PathName, so it never matches a non-empty path.
            If CType(myiter.Current, Document).PathName.Equals(path, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        End While
        Return False
    End Function
    ''' <summary>
    ''' Checks whether a folder is open, or a file within it is open, in Explorer.
    ''' </summary>
    ''' <param name="fname">Directory to check</param>
    ''' <param name="files">List of filenames within the directory</param>
    ''' <returns>true if dir is open</returns>
    Public Shared Function isExplorerFolderOpen(fname As String, Optional ByRef files As List(Of String) = Nothing) As Boolean
        Dim myfiles As New List(Of String) ' initialise the passed files list if not passed
        Try
            ' ShellWindows lists both Explorer and browser windows. Only windows hosted by
            ' explorer are examined.
            For Each window As InternetExplorer In New ShellWindows
                Dim name As String = Path.GetFileNameWithoutExtension(window.FullName).ToLower.ToLowerInvariant
                If name = "explorer" Then
                    Dim folderItems As FolderItems = CType(window.Document, IShellFolderViewDual2).Folder.Items
                    ' A window is identified through its first item, so a window showing an
                    ' empty folder is never reported. fname is lower-cased and given a
                    ' trailing slash before the comparison.
                    If folderItems.Count > 0 AndAlso getFileNameOrPath(folderItems.Item(0).Path, True, False).ToLower = addSlashtoFolder(fname.ToLower) Then ' The a folder contains at least 1 file
                        For Each item As Shell32.FolderItem In folderItems
                            myfiles.Add(item.Path)
                        Next
                        ' files is assigned only on a match. Otherwise it keeps whatever the
                        ' caller passed.
                        files = myfiles
                        windowUtils.ShowWindow(CType(window.HWND, IntPtr), windowUtils.ShowWindowEnum.Minimize)
                        windowUtils.ShowWindow(CType(window.HWND, IntPtr), windowUtils.ShowWindowEnum.Restore)
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        ' Also reached when any shell call throws, because the exception is swallowed.
        Return False
    End Function
    'Check whether the string only contains characters
    Public Shared Function IsLetter(ByVal str As Char) As Boolean
        ' Asc uses the ANSI code page, so only unaccented ASCII letters pass.
        Dim a As Integer = Asc(str)
        If (a >= 65 And a <= 90) Then
            Return True
        ElseIf (a >= 97 And a <= 122) Then
            Return True
        Else
            Return False
        End If
    End Function
    ' Tests whether a character is a number
    Public Shared Function IsNumber(ByVal str As Char) As Boolean
        ' Only ASCII 0 to 9 count. Other Unicode digits return False.
        If (Asc(str) >= 48 And Asc(str) <= 57) Then
            Return True
        Else
            Return False
        End If
    End Function
    ' Tests whether a string is a number
    Public Shared Function IsANumber(ByVal str As String) As Boolean
        ' IsNumeric also accepts signs and decimals such as "-1.5". An empty string returns
        ' False.
        Return IsNumeric(str) ' simplest way of testing
    End Function
    ' Isolate the current selection of elements
    Public Shared Function isolateElements(ByVal v As View, ByVal es As ElementSet) As Boolean
        ' 2/19/2020 Test eliminates isolate exporting of rooms in 3D view, as it causes an error
        ' so switching to an isolated 3D window then won't close it.
        Dim itemIDs As ICollection(Of ElementId) = New List(Of ElementId)
        For Each el As Element In es ' list of ElementIDs in Elem object
            ' Nothing entries in es are skipped.
            If el IsNot Nothing Then
                itemIDs.Add(el.Id)
            End If
        Next
        If es.Size = 1 Then ' this removes rooms from the internal list
            For Each el As Element In es
                ' Only a lone Room in a 3D view is left un-isolated. Rooms inside a larger set
                ' are isolated. Both tests use exact types.
                If v.GetType = GetType(View3D) And el.GetType = GetType(Room) Then

                Else
                    v.IsolateElementsTemporary(itemIDs)
                End If
            Next
        Else
            v.IsolateElementsTemporary(itemIDs)
        End If
        Return False
    End Function
    ' Isolate the current selection of elements
    Public Shared Function isolateElements(ByVal v As View, ByVal es As List(Of ElementId)) As Boolean
        ' 2/19/2020 Test eliminates isolate exporting of rooms in 3D view, as it causes an error
        ' so switching to an isolated 3D window then won't close it.
        Dim itemIDs As ICollection(Of ElementId) = New List(Of ElementId)
        For Each elid As ElementId In es ' list of ElementIDs in Elem object
            ' Ids that do not resolve in MYactiveDoc.doc are left out of the isolated set.
            Dim el As Element = MYactiveDoc.doc.GetElement(elid)
            If el IsNot Nothing Then
                itemIDs.Add(el.Id)
            End If
        Next
        If es.Count = 1 Then ' this removes rooms from the internal list
            For Each elid As ElementId In es
                Dim el As Element = MYactiveDoc.doc.GetElement(elid)
                If el Is Nothing OrElse (v.GetType = GetType(View3D) AndAlso el.GetType = GetType(Room)) Then

                Else
                    v.IsolateElementsTemporary(itemIDs)
                End If
            Next
        Else
            v.IsolateElementsTemporary(itemIDs)
        End If
        Return False
    End Function
    ' Tests whether a filename exists on the drive
    Public Shared Function isStringAFile(ByVal str As String, Optional quiet As Boolean = False) As fileMatch
        If String.IsNullOrWhiteSpace(str) Then Return fileMatch.isNotAFile
        str = str.Trim
        ' The text is trimmed first, so a leading space before ' or # still marks a comment.
        If str.First = "'" Then Return fileMatch.isNotAFile 'ignore easily identifiable comment lines
        If str.First = "#" Then Return fileMatch.isNotAFile ' ignore tags
        If Directory.Exists(str) Then Return fileMatch.isADirectory
        If File.Exists(str) Then Return fileMatch.isAFile
        If File.Exists(Utils.wrap(str, False, False, ",")) Then Return fileMatch.isAFile
        ' In Visual Basic "\\" is two literal backslashes, so a single backslash does not
        ' qualify. Only a drive colon or a doubled backslash, as in a UNC prefix, marks the
        ' text as a likely path.
        If str.Contains(":") Or str.Contains("\\") Then
            ' The result is isPossiblyAFile whether or not the message is shown.
            If Not quiet Then
                ' this routine is re-used in filters and triggers too, where the "file" may be retrieved from a file not on disk, but on onedrive.
                MsgBox("Likely file was not found. Exploring to location.")
                ArExplorerSelFile(str, 0)
            End If
            Return fileMatch.isPossiblyAFile
        End If
        Return fileMatch.isNotAFile
    End Function

    ''' <summary>
    ''' Finds the BIM360 file equivalent if found. 
    ''' </summary>
    ''' <param name="Str">The file, or directory, path.</param>
    ''' <param name="isBIM360">Optional, returns whether the file is a BIM360 file/directory.</param>
    ''' <returns>The BIM360 file equivalent if found.</returns>
    ''' <remarks>
    ''' Unlike Forge Design Automation, Data Connector requires the path to the linked
    ''' file on the local drive/network to remain the same, even when the folder is
    ''' a BIM360/Fusion Team hosted folder, ie, Data Connector cannot translate the
    ''' bimteam path of a file to the one seen in Windows Explorer. 
    ''' </remarks>
    Public Shared Function findBIM360(ByVal Str As String,
        Optional ByRef isBIM360 As Boolean = False) As String
        If String.IsNullOrEmpty(Str) Then Return Str
        Str = Str.ToLower
        ' The input is already lower-cased, so every returned path is lower-case apart from
        ' the local root that replaces the prefix. A path that is not an existing directory,
        ' including any file path, is remapped. For example, "x:\bimteam\proj\a.rvt" becomes
        ' the user profile plus "\BIMTeam\proj\a.rvt". The offsets 7 and 10 are the lengths of
        ' "bimteam" and "dc\accdocs".
        If Str.ToLower.Contains("bimteam") Then
            isBIM360 = True
            If Not Directory.Exists(Str) Then
                Dim userpath As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                If Directory.Exists(userpath & "\BIMTeam") Then
                    Dim Ind As Integer = Str.IndexOf("bimteam") + 7
                    Dim rest As String = Str.Substring(Ind)
                    Return userpath & "\BIMTeam" & rest
                End If
            Else
                Return Str
            End If
        ElseIf Str.Contains("\dc\accdocs\") Then
            isBIM360 = True
            If Not Directory.Exists(Str) Then
                Dim userpath As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                If Directory.Exists(userpath & "\DC\ACCDocs") Then
                    Dim Ind As Integer = Str.IndexOf("dc\accdocs") + 10
                    Dim rest As String = Str.Substring(Ind)
                    Return userpath & "\DC\ACCDocs" & rest
                End If
            Else
                Return Str
            End If
        Else
            Return Str
        End If
        ' Reached only when a cloud path was recognised but the matching local root folder is
        ' missing. isBIM360 is already True at this point.
        Return Nothing
    End Function
    Public Shared Function isStringInArray(arr As String(), find As String, Optional matchCase As Boolean = False) As Boolean
        ' With matchCase False, ToLower is called on find and on every element, so none of
        ' them may be Nothing. With matchCase True, = treats Nothing and "" as equal.
        If Not matchCase Then find = find.ToLower
        For i = 0 To arr.GetUpperBound(0)
            If matchCase Then
                If arr(i) = find Then Return True
            Else
                If arr(i).ToLower = find Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns whether the transaction trans is active or not.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function isTransActive() As Boolean
        ' Any exception while checking the transaction is read as not active.
        Try
            If MYactiveTrans.trans IsNot Nothing Then
                If MYactiveTrans.trans.HasStarted Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns a boolean for a number of easily interpretted strings.
    ''' </summary>
    ''' <param name="str">A string to test the truth of.</param>
    ''' <returns></returns>
    ''' <remarks>It is not case sensitive.</remarks>
    Public Shared Function isTrue(ByVal str As String) As Boolean
        If String.IsNullOrEmpty(str) Then Return False
        Dim s As String = str.ToLower
        Select Case s
            ' The text is lower-cased but not trimmed, so " yes" returns False, as does any
            ' word not listed here.
            Case "y", "yes", "true", "1", "t"
                Return True
        End Select
        Return False
    End Function
    'Check whether the view v is active or not
    Public Shared Function isViewActive(ByVal v As View) As Boolean
        ' Compares integer ids against the active view of v's own document.
        If v.Document.ActiveView.Id.IntegerValue = v.Id.IntegerValue Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
