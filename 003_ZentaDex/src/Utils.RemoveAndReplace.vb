' Shared helpers for a Revit add-in: they turn material asset properties into delimited text, tidy
' string arrays and 2-D string tables, rename categories, reopen views, convert colours, keep an
' in-session print setup and select grid rows. Most methods stand alone and are called one at a
' time. ReadAssetProperty and getAssetInfo call each other to walk nested assets. renameCategory,
' reopenview and saveInSessionPrintSetup rely on the program's shared active-document,
' active-UI-document and command-data holders, so those must be set before they are called.
Imports System.Data.OleDb
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Text.RegularExpressions
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI.Events
Imports WF = System.Windows.Forms
Partial Public Class Utils

    ''' <summary>
    ''' Builds one text line per property as prefix, name, fieldSep, value, then rowSep. With the
    ''' defaults, a Double1 named "x" holding 0.5 gives "x{0.500}". Nested assets, list items and
    ''' connected properties recurse, and each adds its parent's name plus "\" to the prefix it
    ''' passes on.
    ''' </summary>
    Public Shared Function ReadAssetProperty(prop As AssetProperty, Optional rowSep As String = "}", Optional fieldSep As String = "{", Optional prefix As String = "") As String
        ' Mimics reading material properties. But Material assets to be fully read should call getAssetInfo then ReadAssetProperty
        ' which seems to be recursive in its calling.

        ' https://apidocs.co/apps/revit/2021.1/eab18cf3-9c19-8759-5383-6dc362c06b2e.htm
        ReadAssetProperty = prefix
        ' Each case casts prop to the class that matches its Type. An unlisted type adds nothing
        ' but the prefix and the trailing rowSep.
        Select Case prop.Type
            Case AssetPropertyType.Asset
                ' The asset's own name is added to the full current prefix, so nested assets keep
                ' their whole path such as "a\b\".
                ReadAssetProperty = ReadAssetProperty & getAssetInfo(TryCast(prop, Asset), rowSep, fieldSep, prefix & CType(prop, Asset).Name & "\")
            Case AssetPropertyType.Boolean
                Dim atbool As AssetPropertyBoolean = TryCast(prop, AssetPropertyBoolean)
                ReadAssetProperty = ReadAssetProperty & atbool.Name & fieldSep & atbool.Value.ToString
            Case AssetPropertyType.Double1
                Dim atdbl As AssetPropertyDouble = TryCast(prop, AssetPropertyDouble)
                ' Numbers are rounded to three decimals by FormatNumber, so 0.12345 is written as
                ' "0.123".
                ReadAssetProperty = ReadAssetProperty & atdbl.Name & fieldSep & FormatNumber(atdbl.Value, 3)
            Case AssetPropertyType.Double2
                Dim ptdblar2d As AssetPropertyDoubleArray2d = TryCast(prop, AssetPropertyDoubleArray2d)
                ReadAssetProperty = ReadAssetProperty & ptdblar2d.Name & fieldSep
                Dim tempstr As String = "("
                ' Vector values are written as a bracketed list, so (1, 2) becomes
                ' "(1.000,2.000)". The last comma is removed with trimEnd before the closing
                ' bracket is added.
                For j As Integer = 0 To 1
                    tempstr = tempstr & FormatNumber(ptdblar2d.Value.Item(j), 3) & ","
                Next
                ReadAssetProperty = ReadAssetProperty & trimEnd(tempstr, ",") & ")"
            Case AssetPropertyType.Double3
                Dim ptdblar3d As AssetPropertyDoubleArray3d = TryCast(prop, AssetPropertyDoubleArray3d)

                ReadAssetProperty = ReadAssetProperty & ptdblar3d.Name & fieldSep
                Dim tempstr As String = "("
                For j As Integer = 0 To 2
                    tempstr = tempstr & FormatNumber(ptdblar3d.GetValueAsDoubles.Item(j), 3) & ","
                Next
                ReadAssetProperty = ReadAssetProperty & trimEnd(tempstr, ",") & ")"
            Case AssetPropertyType.Double4
                Dim ptdblar4d As AssetPropertyDoubleArray4d = TryCast(prop, AssetPropertyDoubleArray4d)
                ReadAssetProperty = ReadAssetProperty & ptdblar4d.Name & fieldSep
                Dim tempstr As String = "("
                For j As Integer = 0 To 3
                    tempstr = tempstr & FormatNumber(ptdblar4d.GetValueAsDoubles.Item(j), 3) & ","
                Next
                ReadAssetProperty = ReadAssetProperty & trimEnd(tempstr, ",") & ")"
            ' The 4x4 matrix does not use brackets. Each of its values comes after its own
            ' fieldSep, and then a rowSep follows the matrix. The general rowSep at the end adds a
            ' second one.
            Case AssetPropertyType.Double44
                Dim ptdblar4d As AssetPropertyDoubleMatrix44 = TryCast(prop, AssetPropertyDoubleMatrix44)
                Dim doubAr As DoubleArray = ptdblar4d.Value
                ReadAssetProperty = ReadAssetProperty & ptdblar4d.Name
                For Each dbl As Double In doubAr
                    ReadAssetProperty = ReadAssetProperty & fieldSep & FormatNumber(dbl, 3)
                Next
                ReadAssetProperty = ReadAssetProperty & rowSep
            ' The enum is written as its integer value, not as a member name.
            Case AssetPropertyType.Enumeration
                Dim ptEnum As AssetPropertyEnum = TryCast(prop, AssetPropertyEnum)
                Dim myEnum As Integer = ptEnum.Value
                ReadAssetProperty = ReadAssetProperty & ptEnum.Name & fieldSep & myEnum
            Case AssetPropertyType.Float
                Dim ptEnum As AssetPropertyFloat = TryCast(prop, AssetPropertyFloat)
                Dim Fol As Single = ptEnum.Value
                ReadAssetProperty = ReadAssetProperty & ptEnum.Name & fieldSep & Fol
            Case AssetPropertyType.Float3
                ' The loop runs over every value that GetValue returns, so the output has as many
                ' entries as the array holds, not a fixed three.
                Dim ptFloarray As AssetPropertyFloatArray = TryCast(prop, AssetPropertyFloatArray)
                Dim fols As IList(Of Single) = ptFloarray.GetValue
                ReadAssetProperty = ReadAssetProperty & ptFloarray.Name & fieldSep
                Dim tempstr As String = "("
                For Each fol As Single In fols
                    tempstr = tempstr & FormatNumber(fol, 3) & ","
                Next
                ReadAssetProperty = ReadAssetProperty & trimEnd(tempstr, ",") & ")"
            Case AssetPropertyType.Longlong
                Dim ptint64 As AssetPropertyInt64 = TryCast(prop, AssetPropertyInt64)
                Dim myInt64 As Long = ptint64.Value
                ReadAssetProperty = ReadAssetProperty & ptint64.Name & fieldSep & myInt64.ToString
            Case AssetPropertyType.Integer
                Dim ptint As AssetPropertyInteger = TryCast(prop, AssetPropertyInteger)
                Dim myInt As Integer = ptint.Value
                ReadAssetProperty = ReadAssetProperty & ptint.Name & fieldSep & myInt.ToString
            Case AssetPropertyType.List
                Dim ptlist As AssetPropertyList = TryCast(prop, AssetPropertyList)

                ' Each list item is read with only the list's name as its prefix, not the full
                ' incoming prefix. Every item is followed by a rowSep.
                Dim mylist As IList(Of AssetProperty) = ptlist.GetValue
                For Each myitem As AssetProperty In mylist
                    ReadAssetProperty = ReadAssetProperty & ReadAssetProperty(myitem, rowSep, fieldSep, CType(prop, AssetPropertyList).Name & "\") & rowSep
                Next
            Case AssetPropertyType.String
                Dim ptstring As AssetPropertyString = TryCast(prop, AssetPropertyString)
                Dim myString As String = ptstring.Value
                ReadAssetProperty = ReadAssetProperty & ptstring.Name & fieldSep & myString
            ' The connected properties of a reference are written here. The non-reference branch
            ' after the Select skips references, so they are not written twice.
            Case AssetPropertyType.Reference
                Dim ptstring As AssetPropertyReference = TryCast(prop, AssetPropertyReference)
                Dim conprops As IList(Of AssetProperty) = CType(prop, AssetPropertyReference).GetAllConnectedProperties
                For Each myitem As AssetProperty In conprops
                    ReadAssetProperty = ReadAssetProperty & ReadAssetProperty(myitem, rowSep, fieldSep, CType(prop, AssetPropertyReference).Name & "\") & rowSep
                Next
            Case AssetPropertyType.Time
                Dim aptj As AssetPropertyTime = TryCast(prop, AssetPropertyTime)
                Dim myITime As Date = aptj.Value
                ReadAssetProperty = ReadAssetProperty & aptj.Name & fieldSep & myITime.ToString
            Case AssetPropertyType.ULonglong
                Dim aptj As AssetPropertyUInt64 = TryCast(prop, AssetPropertyUInt64)
                Dim myITime As ULong = aptj.Value
                ReadAssetProperty = ReadAssetProperty & aptj.Name & fieldSep & myITime.ToString

        End Select


        ' Every property ends with rowSep. Unless it is a reference, which writes them above, its
        ' connected properties follow, each prefixed with this property's name only, not the full path.
        ReadAssetProperty = ReadAssetProperty & rowSep
        If prop.Type <> AssetPropertyType.Reference Then
            For Each ap As AssetProperty In prop.GetAllConnectedProperties
                ReadAssetProperty = ReadAssetProperty & ReadAssetProperty(ap, rowSep, fieldSep, prop.Name & "\")
            Next
        End If
    End Function

    ''' <summary>
    ''' Writes nV into regpar as two-byte units starting at offSet. Each unit is the character's
    ''' code followed by a zero. For "AB" at offset 10 it sets items 10..13 to 65, 0, 66, 0. The
    ''' result is only the change to regpar; the function returns no value.
    ''' </summary>
    Public Shared Function RegWordtoBytes(ByRef regpar As Object, nV As String, offSet As Long, Optional zeroEnd As Boolean = False)
        Dim r1(nV.Length) As Char
        Dim chars As Char() = nV
        Dim j As Integer = 1
        ' The loop index runs over even offsets up to (length-1)*2 + offSet, one step per
        ' character. j moves through nV with 1-based Mid positions.
        For i As Long = offSet To (Len(nV) - 1) * 2 + offSet Step 2
            regpar(i) = AscW(Mid(nV, j, 1))
            regpar(i + 1) = &H0
            ' Each pass of the loop also sets the next two items to zero. The next character then
            ' overwrites them. The net effect is two extra zero bytes after the last character
            ' only.
            If zeroEnd Then
                regpar(i + 2) = &H0
                regpar(i + 3) = &H0
            End If
            j += 1
        Next
    End Function
    ''' <summary>
    ''' Returns the non-blank entries of vals, trimmed, in their original order. Entries are joined
    ''' as the comment below describes. For {"a","x","b&gt;"} the result is {"a" &amp; Cr &amp;
    ''' "b&gt;"}.
    ''' </summary>
    Public Shared Function remBlanks(ByVal vals() As String) As String()
        ' The result starts as large as the input, because it can never hold more entries. It is
        ' cut down to the used count at the end.
        ReDim remBlanks(vals.GetUpperBound(0))
        Dim valCount As Integer = 0

        For i = 0 To vals.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(vals(i)) Then
                If vals(i).LastIndexOf(">") <> vals(i).Length - 1 AndAlso i + 2 <= vals.GetUpperBound(0) Then 'accounts for arrays, in many cases being slopes end in > for description, we need the two of these to be counted as 1.
                    ' A non-blank entry not ending in ">" is joined to the entry two places on.
                    ' The entry between them is dropped unchecked.
                    remBlanks.SetValue(vals(i).Trim() & ControlChars.Cr & vals(i + 2).Trim(), valCount)
                    i += 2
                Else
                    remBlanks.SetValue(vals(i).Trim(), valCount)
                End If

                valCount += 1
            End If
        Next
        ' If every entry is blank, valCount is 0 and the array is resized to upper bound -1, which
        ' leaves an empty array.
        ReDim Preserve remBlanks(valCount - 1)
    End Function
    ''' <summary>
    ''' Returns a new table without the blank rows, keeping every column. When column is -1 a row
    ''' counts as blank only if all its cells are blank. Otherwise only the given column decides.
    ''' Arrays pass by reference, so the marker written below also changes the caller's table.
    ''' </summary>
    Public Shared Function removeBlankData(ByVal str(,) As String, Optional ByVal column As Integer = -1) As String(,)
        'Sets any rows where all items are blank to a string "blank"
        Dim setBlank As Boolean = True
        Dim Count As Integer = 0
        ' The first pass counts the rows to keep and tags each dropped row by writing "blank" into
        ' its first cell. For three rows where the middle one is all whitespace, Count ends at 2.
        For i As Integer = 0 To str.GetUpperBound(0)
            If column = -1 Then
                For j As Integer = 0 To str.GetUpperBound(1)
                    If Not String.IsNullOrWhiteSpace(str(i, j)) Then
                        setBlank = False
                        Exit For
                    End If
                Next
            Else
                If Not String.IsNullOrWhiteSpace(str(i, column)) Then setBlank = False
            End If
            ' setBlank starts as True for each row and is reset after every row, so a verdict
            ' never carries over to the next row.
            If setBlank Then
                str(i, 0) = "blank"
            Else
                Count += 1
            End If
            setBlank = True
        Next
        'redim array to remove blank spots
        Dim newStr(0 To Count - 1, 0 To str.GetUpperBound(1)) As String
        ' The second pass copies the rows whose first cell is not the "blank" tag into the new
        ' table, in order.
        Count = 0
        For i As Integer = 0 To str.GetUpperBound(0)
            If str(i, 0) <> "blank" Then
                For j As Integer = 0 To str.GetUpperBound(1)
                    newStr(Count, j) = str(i, j)
                Next
                Count += 1
            End If
        Next
        Return newStr
    End Function
    ''' <summary>
    ''' Removes the default Revit keyword and thermal-conductivity entries from t1. The keys come
    ''' from wrap with the same arguments used for these names, so they only match lists built with
    ''' that same wrap form. SortedList.Remove skips a key that is missing.
    ''' </summary>
    Public Shared Function removeJunkStructPars(ByRef t1 As SortedList(Of String, String))
        ' Common non-iterative parameters in Revit added by default
        t1.Remove(wrap("Keywords", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity X", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity Y", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity Z", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity", False, False, ","))
    End Function
    ''' <summary>
    ''' Removes the same entries as removeJunkStructPars, plus Sharing, Unit weight and Subclass.
    ''' </summary>
    Public Shared Function removeJunkThermalPars(ByRef t1 As SortedList(Of String, String))
        ' Common non-iterative parameters in Revit added by default
        t1.Remove(wrap("Keywords", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity X", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity Y", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity Z", False, False, ","))
        t1.Remove(wrap("Thermal Conductivity", False, False, ","))
        t1.Remove(wrap("Sharing", False, False, ","))
        t1.Remove(wrap("Unit weight", False, False, ","))
        t1.Remove(wrap("Subclass", False, False, ","))
    End Function
    ''' <summary>
    ''' Renames a category rather than using .setname method
    ''' </summary>
    ''' <param name="cat">Category to be renamed (can be subcategory)</param>
    ''' <param name="newName">New name</param>
    ''' <returns>True if successful</returns>
    ''' <remarks>Not tested for subcategories</remarks>
    Public Shared Function renameCategory(ByRef cat As Category, newName As String, Optional localDoc As Document = Nothing) As Boolean
        ' Only subcategories pass the first check. Top-level categories have no Parent. Built-in
        ' categories have ids below BuiltInCategory.INVALID, so they are also refused.
        renameCategory = False
        If cat.Parent Is Nothing Then Return False
        If cat.Id.IntegerValue < BuiltInCategory.INVALID Then Return False
        Dim newcat As Category = Nothing
        Dim tempTrans As Transaction = Nothing
        Try
            If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

            ' Looks for a category that already has newName, under the same parent in a family or
            ' across the project otherwise. The rename goes ahead only if none is found, which
            ' avoids duplicate names.
            If localDoc.IsFamilyDocument Then
                newcat = getFamilyCat(cat.Parent.Name, newName, Nothing, 0, localDoc)
            Else
                newcat = getCat(newName, "", Nothing, BuiltInCategory.INVALID)
            End If
            If newcat Is Nothing Then
                tempTrans = New Transaction(localDoc, "Rename Category")
                ' A transaction is started only when none is already open. If the caller already
                ' holds one, the rename joins it and is not committed here.
                If Not localDoc.IsModifiable Then tempTrans.Start()
                myGetElement(cat.Id, Nothing).Name = newName
                If tempTrans.HasStarted Then tempTrans.Commit()

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' On any failure the local transaction, if one was created, is disposed and False is
            ' returned. The exception is not passed on.
            If tempTrans IsNot Nothing Then tempTrans.Dispose()
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Closes the active UI view and opens v again. If v is Nothing, the active view from
    ''' setActiveView is used. getopenviews returns the open UI views and sets activeUIView by
    ''' reference.
    ''' </summary>
    Public Shared Function reopenview(v As View)
        'Particularly for when view gets deleted resave it and reload it
        If v Is Nothing Then v = setActiveView(Nothing, Nothing)
        Dim activeUIView As Autodesk.Revit.UI.UIView = Nothing
        Dim myviews As List(Of Autodesk.Revit.UI.UIView) = getopenviews(v.Document, Nothing, activeUIView)
        If myviews IsNot Nothing Then
            ' With more than one view open, the active one can be closed directly, and v is then
            ' opened again.
            If myviews.Count > 1 Then
                'Really need to focus on the first view but for time-being close views then reopen.
                activeUIView.Close()
                openView(v.Id, Nothing, "", False)
            ElseIf myviews IsNot Nothing Then
                'Now check to see if it was the only view and the reason it is closed is that it has been deleted rather than a normal build
                Dim vList As List(Of View) = getViewsByName(Nothing, v.Document, ViewType.FloorPlan, True)
                ' With only one view open, Revit does not allow it to be closed. So another floor
                ' plan is opened and made active first, to hold focus while v is closed and
                ' reopened.
                If vList IsNot Nothing Then
                    If vList.Count > 0 Then
                        For i As Integer = 0 To vList.Count - 1
                            If vList(i).Id <> v.Id Then
                                If v.CanBePrinted AndAlso Not v.IsTemplate Then
                                    Dim myview As Autodesk.Revit.UI.UIView
                                    ' Steps in order: open and activate the other plan, close the
                                    ' old UI view, read the now-active UI view into myview,
                                    ' activate and open v, then close the temporary plan. On
                                    ' failure a message is shown and the loop tries the next plan.
                                    Try
                                        openView(vList(i).Id, Nothing, "", False)
                                        MYactiveUIDoc.uidoc.ActiveView = vList(i)
                                        activeUIView.Close()
                                        getopenviews(v.Document, Nothing, myview)
                                        MYactiveUIDoc.uidoc.ActiveView = v
                                        openView(v.Id, Nothing, "", False)
                                        myview.Close()
                                        Exit For
                                    Catch ex As Exception
                                        MsgBox("Failed in reopening view - " & v.Name)
                                    End Try
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Replaces findString in oString and returns the result. retChanged is set when at least one
    ''' replacement is made. A leading "^" means the match must start at the first character of the
    ''' whole string. A trailing "$" means it must end at the last character.
    ''' </summary>
    Public Shared Function repString(ByVal oString As String, ByVal findString As String, ByVal replaceString As String, Optional ByRef retChanged As Boolean = False, Optional ignoreCase As Boolean = True) As String
        'if a fidstring has a ^ at start then means it must be at start of word similarily end with a $
        Dim fcount As Integer = 0
        Dim startChar, endChar As Boolean
        startChar = False
        endChar = False
        repString = oString
        ' Only the first match is replaced on each pass. Passes repeat while replaceString does
        ' not contain findString, ignoring case, so every match is replaced. When replaceString
        ' contains findString, only one pass runs, which avoids replacing text that was just
        ' inserted. For example, "a-b-c" with "-" to "+" goes to "a+b-c", then "a+b+c", and stops
        ' when no match remains.
        Do
            If findString(0) = "^" Then
                startChar = True
                findString = findString.Substring(1)
            End If
            If findString(findString.Length - 1) = "$" Then
                endChar = True
                findString = findString.Substring(0, findString.Length - 1)
            End If

            ' Both branches give a 1-based position with 0 for no match. IndexOf returns -1, so
            ' adding 1 makes it match InStr.
            If ignoreCase = True Then
                fcount = InStr(UCase(oString), UCase(findString))
            Else
                fcount = oString.IndexOf(findString) + 1
            End If
            If fcount = 0 Then
                repString = oString
                Exit Function
            End If
            ' The anchors are checked only against the first match found. If that match is not at
            ' the required edge, the string is returned with the changes made so far.
            If startChar Then
                If fcount = 1 Then
                Else
                    repString = oString
                    Exit Function
                End If
            End If
            If endChar Then
                If fcount + findString.Length - 1 = oString.Length Then
                Else
                    repString = oString
                    Exit Function
                End If
            End If
            Dim flength As Integer = findString.Length
            Dim slength As Integer = oString.Length

            Dim str1 As String
            If fcount > 1 Then
                str1 = Left(oString, fcount - 1)
            Else
                str1 = ""
            End If
            retChanged = True
            ' Takes the text after the match. For "abcdef" with "cd", fcount is 3, so Right keeps
            ' 6-2-3+1 = 2 characters, "ef", and str1 is "ab".
            Dim str2 As String = Right(oString, slength - flength - fcount + 1)

            oString = str1 + replaceString + str2
        Loop While InStr(LCase(replaceString), LCase(findString)) = 0
        Return oString
    End Function

    ''' <summary>
    ''' Turns "MM" into "mm" only where it stands apart from letters, so "10MM THK" becomes "10mm
    ''' THK".
    ''' </summary>
    Public Shared Function repStringMM(ByVal oString As String) As String
        If InStr(oString, "MM") = 0 Then Return oString
        'Need to limit here to manage mm, so to ensurethat the M is not part of metres, or metres squared
        For i As Integer = 0 To oString.Length - 2
            ' "MM" becomes "mm" only where neither neighbour counts as a letter, so "MM" inside a
            ' word is kept. Past either end, the neighbour is taken as a space.
            If oString.Substring(i, 2) = "MM" Then
                ' The replacement keeps the length the same, so the loop bound worked out from the
                ' original length and the positions not yet checked stay valid.
                Dim preChar As String = If(i > 0, oString.Substring(i - 1, 1), " ")
                Dim postChar As String
                If i + 2 < oString.Length Then
                    postChar = oString.Substring(i + 2, 1)
                Else
                    postChar = " "
                End If
                If IsLetter(preChar) Or IsLetter(postChar) Then Continue For
                Dim length As Integer = oString.Length
                Dim str1 = Left(oString, i)
                Dim str2 As String
                str2 = oString.Substring(i + 2)
                oString = str1 & "mm" & str2
            End If
        Next
        Return oString
    End Function

    ''' <summary>
    ''' Returns a copy of rows 0..lastrow with every column. For example, a 20-row table whose last
    ''' non-blank row is 14 gives 15 rows.
    ''' </summary>
    Public Shared Function resizeArray(str(,) As String, Optional lastrow As Integer = -1) As String(,)
        'Set last row if you want the array reduced to less than it's size so say the original array will last row of 15 leaving this blank will consider
        ' the last row as being the first with only blank entries from the start,
        ' set a last row and this will be fixed
        If str Is Nothing Then Return Nothing
        Dim lastcol As Integer = str.GetUpperBound(1)
        ' Searches upward from the last row. The first row with any non-blank cell becomes
        ' lastrow, and the GoTo leaves both loops at once.
        If lastrow = -1 Then
            For i As Integer = str.GetUpperBound(0) To 0 Step -1
                For j As Integer = 0 To lastcol
                    If Not String.IsNullOrWhiteSpace(str(i, j)) Then
                        lastrow = i
                        GoTo line1
                    End If
                Next
            Next
        End If
line1:
        ' If every row is blank, lastrow stays -1 and the copy has no rows. A lastrow given by the
        ' caller is used unchecked, so it must not go past the source's last row.
        Dim str3(0 To lastrow, 0 To str.GetUpperBound(1)) As String
        For i As Integer = 0 To lastrow
            For j As Integer = 0 To lastcol
                str3(i, j) = str(i, j)
            Next
        Next
        Return str3
    End Function
    ''' <summary>
    ''' Moves a point-based panel so that its location elevation matches pt.Z. Returns False, after
    ''' showing a message, if the move does not reach it.
    ''' </summary>
    Public Shared Function resolveRL(ByVal mypan As FamilyInstance, ByVal pt As XYZ) As Boolean
        'tries to reslove the RL of panel
        Dim loc As XYZ = TryCast(mypan.Location, LocationPoint).Point
        If Not nearlyequals(loc.Z, pt.Z, 0.00000001) Then
            ' The move uses the full vector from the current location to pt. X and Y also shift to
            ' pt, not just Z. MoveElement needs the document to be modifiable, so the caller must
            ' have a transaction open.
            Dim moveXYZ = pt.Subtract(loc)
            ElementTransformUtils.MoveElement(mypan.Document, mypan.Id, moveXYZ)
            ' The level is checked again after the move, and Z must then be within 1e-8 of pt.Z.
            If Not nearlyequals(TryCast(mypan.Location, LocationPoint).Point.Z, pt.Z, 0.00000001) Then
                MsgBox("Failed resolution of RL of panel. Gave it my best shot. Sorry.")
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Gives red, green and blue joined by sep, so pure red becomes "255:0:0". A colour that is not
    ''' valid gives "Invalid".
    ''' </summary>
    Public Shared Function revitColor2String(col As Autodesk.Revit.DB.Color, Optional sep As String = ":") As String
        If col.IsValid Then
            revitColor2String = col.Red.ToString & sep & col.Green.ToString & sep & col.Blue.ToString
        Else
            revitColor2String = "Invalid"
        End If
    End Function
    ''' <summary>
    ''' Alpha is not included, so only the three colour channels go out, in the same order as
    ''' revitColor2String.
    ''' </summary>
    Public Shared Function drawingColor2String(col As System.Drawing.Color, Optional sep As String = ":") As String
        Return col.R.ToString & sep & col.G.ToString & sep & col.B.ToString
    End Function
    ''' <summary>
    ''' Reads "R:G:B" text, the inverse of the two formatters above, and joins the channels blue
    ''' first, then green, then red, as binary digits.
    ''' </summary>
    Public Shared Function RGB2Int(ICol As String, Optional splitChar As String = ":") As Integer
        Dim RGBA As System.Array
        RGBA = Split(ICol, splitChar)
        ' With each channel as eight binary digits, blue is the highest byte. So "255:128:0" reads
        ' as 0*65536 + 128*256 + 255 = 33023.
        Dim B As String = padStrNum(Convert.ToString(CInt(RGBA(2)), 2), 8)
        Dim G As String = padStrNum(Convert.ToString(CInt(RGBA(1)), 2), 8)
        Dim R As String = padStrNum(Convert.ToString(CInt(RGBA(0)), 2), 8)
        RGB2Int = Convert.ToInt32(BinaryToBase10(B & G & R))
    End Function


    ''' <summary>
    ''' Applies the in-session print settings by saving them under tempSaveName and applying them.
    ''' When force is set, the current setup is saved the same way. Returns True only when this
    ''' completes without an exception.
    ''' </summary>
    Public Shared Function saveInSessionPrintSetup(ByRef pm As PrintManager, Optional tempSaveName As String = "ARTemp", Optional force As Boolean = False) As Boolean
        ' If using in session setting then save and reread (to prevent saves ie not In Session
        saveInSessionPrintSetup = False
        Dim STP As New PrintSTP(pm, MYactiveCommandData.commdata, MYactiveCommandData.commdata.Application.ActiveUIDocument.Document)
        ' The setup is saved only when the current setting is the unnamed in-session one, unless
        ' force is set.
        If STP.SettingName = "<In-Session>" Or force Then
            Try
                ' Any old setup with this name is deleted first so SaveAs does not clash. After
                ' Apply the temporary name is deleted again, so no extra named setup is left in
                ' the document.
                chkdeletePrintsetup(tempSaveName, Nothing, False)
                pm.PrintSetup.SaveAs(tempSaveName)
                pm.Apply()
                chkdeletePrintsetup(tempSaveName, Nothing, False)
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Selects the grid rows that match any row of vals and clears the selection on all other rows.
    ''' Returns False, leaving the selection unchanged, when nothing matches or the inputs do not
    ''' fit.
    ''' </summary>
    Public Shared Function selectDataGridRowsByArray(ByRef dg As WF.DataGridView, vals(,) As String, Optional firstItemOnlyMatch As Boolean = False) As Boolean
        Dim selectIndeces As New List(Of Integer)
        If (dg Is Nothing Or vals Is Nothing) Then Return False
        ' The grid's column count must equal the number of columns in vals, because cells are
        ' compared by column index.
        If dg.Rows.Count = 0 OrElse dg.Rows(0).Cells.Count - 1 <> vals.GetUpperBound(1) Then Return False
        For i As Integer = 0 To vals.GetUpperBound(0)
            For Each k As WF.DataGridViewRow In dg.Rows
                ' A grid row matches when its first cell equals vals(i, 0) and, unless
                ' firstItemOnlyMatch is set, every later cell also matches. With vals {"A","1"},
                ' grid rows ("A","1") and ("A","2") match only the first. With firstItemOnlyMatch
                ' both match.
                If myValue(k.Cells(0)) = vals(i, 0) Then
                    If firstItemOnlyMatch Then
                        selectIndeces.Add(k.Index)
                    Else
                        For j As Integer = 1 To vals.GetUpperBound(1)
                            If vals(i, j) <> myValue(k.Cells(j)) Then
                                ' On the first cell that differs, the code jumps to the next grid
                                ' row without adding this one.
                                GoTo nextitem2
                            End If
                        Next
                        selectIndeces.Add(k.Index)
                    End If
                End If
nextitem2:
            Next
        Next
        'chek if any match
        If selectIndeces.Count > 0 Then
            ' A grid row matched by several vals rows appears more than once in the list. Contains
            ' still selects it only once.
            For i As Integer = 0 To dg.Rows.Count - 1
                If selectIndeces.Contains(i) Then
                    dg.Rows(i).Selected = True
                Else
                    dg.Rows(i).Selected = False
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function
End Class
