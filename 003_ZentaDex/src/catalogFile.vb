' Writes a Revit type catalog for the open family: a comma-separated .txt file next to the family
' file, with one row per family type and one column per chosen type parameter, and a header row
' that tags each parameter with its spec and unit catalog strings. Execute checks the document and
' calls createCatFile. createCatFile runs chkCatalogFile for the overwrite prompt and optional
' backup, picks parameters through getFamilyPars and a selection dialog, then fills a
' two-dimensional string array that textFileWrite saves. The other helpers work on fixed files
' under c:\temp, to add test parameters for every spec and to compare exported comma-separated
' lists.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)> _
Public Class catalogFile
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Assigned from the command data at the start of every Execute.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared outFile As String
    Public Shared cbType As Boolean
    Public Shared cbHost As Boolean
    Public Shared cbHostType As Boolean
    Public Shared cbRoom As Boolean
    Public Shared cbCommon As Boolean
    Public Shared tickedCats As String
    Public Shared maxVal As Integer
    Dim logstr As String = ""
    ''' <summary>
    ''' Rejects non-family documents and unsaved families, because the catalog path is taken from
    ''' the family's own file path. It then calls createCatFile with overWrite set, the result
    ''' opened afterwards, the parameter dialog shown, and unused type parameters offered as well.
    ''' transStop runs whatever createCatFile returned.
    ''' </summary>
    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        Call myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        If Not MYactiveDoc.doc.IsFamilyDocument Then
            MsgBox("Family Catalogue Creator only works in family files.", MsgBoxStyle.OkOnly)
            Return Result.Failed
        ElseIf String.IsNullOrWhiteSpace(MYactiveDoc.doc.PathName) Then
            MsgBox("Please save the family before using this command")
            Return Result.Failed
        End If

        Call createCatFile(MYactiveDoc.doc, Nothing, True, True, False, True)
        Call transStop(True, False, False)

        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Runs the comparison for field 2, written as s1, and then for field 4, written as s2, of each
    ''' '#'-separated record, and opens c:\temp\dif.txt.
    ''' </summary>
    Public Shared Function newComp()
        Call compFiles(2)
        Call compFiles(4)
        openFileInDefApp("C:\temp\dif.txt", False, False)
    End Function
    ''' <summary>
    ''' Reads the first line of c:\temp\1.txt and c:\temp\2.txt and keys each record by its first
    ''' field. For each key found in both files whose chosen field differs, ignoring case, it emits
    ''' a VB line that maps the old value to the new one. For example, with idx 2, a key whose
    ''' values are "abc" and "xyz" gives if s1.equals("abc") then s1 = "xyz". Keys found in only one
    ''' file are ignored, and duplicate lines are dropped before sorting.
    ''' </summary>
    Public Shared Function compFiles(idx As Integer)
        Dim f1 As String = textFileReadLines("c:\temp\1.txt", False).First
        Dim f2 As String = textFileReadLines("c:\temp\2.txt", False).First

        Dim arr1 As SortedList(Of String, String) = decode(f1, idx)
        Dim arr2 As SortedList(Of String, String) = decode(f2, idx)

        Dim myIdx As String = "s1"
        If idx = 4 Then myIdx = "s2"

        Dim mylist As New List(Of String)
        For Each key As String In arr1.Keys
            Dim v1 As String = arr1(key)
            If arr2.ContainsKey(key) Then
                Dim v2 As String = arr2(key)
                If Not v1.ToLower.Equals(v2.ToLower) Then
                    Dim newstr As String = "if " & myIdx & ".equals(""" & v1 & """) then " & myIdx & " = """ & v2 & """"
                    If Not mylist.Contains(newstr) Then
                        mylist.Add(newstr)
                    End If
                End If
            End If
        Next
        mylist.Sort()
        Dim logstr As String = ""
        For Each s In mylist
            logstr &= s & vbCrLf
        Next

        writelog(logstr, "c:\temp\dif.txt", False, False, False, False, False, False)

    End Function
    ''' <summary>
    ''' Splits on commas into records and each record on '#'. Records with fewer than five fields
    ''' are skipped, so idx up to 4 is always in range, and the first record for a key wins. For
    ''' example, "A#b#c#d#e" with idx 2 maps key "A" to "c".
    ''' </summary>
    Public Shared Function decode(inStr As String, idx As Integer) As SortedList(Of String, String)
        Dim mylist As List(Of String) = inStr.Split(",").ToList

        Dim myarr As New SortedList(Of String, String)
        For Each myline In mylist
            Dim ar() As String = myline.Split("#")
            If ar.Count >= 5 Then
                If Not myarr.ContainsKey(ar(0)) Then
                    myarr.Add(ar(0), ar(idx))
                End If
            End If
        Next
        Return myarr
    End Function
    ''' <summary>
    ''' Uses the defaults of AddAllFamilyParameterTypes, so the parameters go into the active
    ''' document as type parameters. No value is returned.
    ''' </summary>
    Public Shared Function createAllParTypes() As String
        AddAllFamilyParameterTypes()
    End Function
    ''' <summary>
    ''' In one transaction, adds a Data-group family parameter for each spec from myGetAllSpecs,
    ''' named Def-&lt;spec TypeId&gt;-&lt;counter&gt;. Specs that the FamilyManager rejects throw
    ''' and are skipped silently. The counter only advances on success, so the suffixes run 0, 1, 2
    ''' and so on without gaps.
    ''' </summary>
    Public Shared Function AddAllFamilyParameterTypes(Optional famdoc As Document = Nothing, Optional asInstance As Boolean = False, Optional ByVal value As String = "10") As Boolean
        setToMyActiveDocIfNothing(famdoc)
        Dim fman As FamilyManager = famdoc.FamilyManager
        Dim spec As List(Of ForgeTypeId) = extensions.myGetAllSpecs()
        transStart("AddPars", False)
        Dim myidx As Integer = 0
        For Each s As ForgeTypeId In spec
            Try
                Dim dtype As String = s.TypeId
                fman.AddParameter("Def-" & dtype & "-" & myidx.ToString, GroupTypeId.Data, s, asInstance)
                myidx += 1
            Catch ex As Exception
            End Try
        Next
        transStop(True, False, False)
        Return True
    End Function

    ''' <summary>
    ''' Builds a shared parameter file with one PARAM line per spec. For each spec it rewrites fname
    ''' with the header, the lines accepted so far and the new candidate, then calls
    ''' getSharedParsFile. The candidate is kept only if that call returns an object; otherwise, or
    ''' if it throws, the display name goes to missinglist. The final write holds only the accepted
    ''' lines, and the missing names are logged one at a time.
    ''' </summary>
    Public Shared Function CreateAllSharedPars(Optional fname As String = "c:\temp\allgenSP.Txt") As Boolean

        Dim specs As List(Of ForgeTypeId) = extensions.myGetAllSpecs()
        Dim ls As New List(Of String)
        Dim idx As Integer = 0
        Dim missinglist As New List(Of String)
        For Each spec In specs
            Try
                Dim mydis As String = ""

                Try
                    ' Specs that have no catalog string fall back to their TypeId, which is then
                    ' also used to form the lower-cased name.
                    mydis = UnitUtils.GetTypeCatalogStringForSpec(spec)
                Catch ex As Exception
                    mydis = spec.TypeId
                End Try

                Dim myname As String = mydis.ToLower
                ' Generated GUIDs differ only in the digits taken from the running index. The
                ' index advances for rejected specs as well, so no GUID is reused.
                Dim tstamp As String = "3ae19c00-c1c1-4193-8aa4-32fb1124" & padNum(idx, 4)
                ' Leaves the data category and description columns empty, sets the group, visible
                ' and user-modifiable columns to 1, and puts 0 in the final column.
                Dim tstamp2 As String = vbTab & vbTab & "1" & vbTab & "1" & vbTab & vbTab & "1" & vbTab & "0"
                Dim str2 As String = "PARAM" & vbTab & tstamp & vbTab & "Def-" & myname & vbTab & mydis & tstamp2
                idx += 1
                Dim allS As List(Of String) = createSharedParameterDefinitionHeader("Exported").ToList
                myAddList(allS, ls)
                allS.Add(str2)
                Call textFileWrite(fname, allS.ToArray, False, False, False, False)

                'check for all priors
                Try
                    If getSharedParsFile(Nothing, True) IsNot Nothing Then
                        ls.Add(str2)
                    Else
                        missinglist.Add(mydis)
                    End If
                Catch ex As Exception
                    missinglist.Add(mydis)
                End Try

            Catch ex As Exception
            End Try

        Next
        Dim finalS As List(Of String) = createSharedParameterDefinitionHeader("Exported").ToList
        myAddList(finalS, ls)
        Call textFileWrite(fname, finalS.ToArray, False, False, False, False)
        For Each s In missinglist
            writelog(s, "", False, False, False, False, False, False)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Returns False when chkCatalogFile refuses, the document is not a family, it has no types, or
    ''' the dialog is cancelled. overWrite is passed to chkCatalogFile as its backup flag, so an
    ''' existing catalog is copied to .bak before being replaced.
    ''' </summary>
    Public Shared Function createCatFile(Optional localDoc As Document = Nothing _
                                         , Optional famparsList As List(Of FamilyParameter) = Nothing _
                                         , Optional overWrite As Boolean = False _
                                         , Optional openFile As Boolean = True _
                                         , Optional usedParsOnly As Boolean = False _
                                         , Optional interactive As Boolean = True _
                                         ) As Boolean
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not chkCatalogFile(localDoc, overWrite) Then
            Return False
        End If

        If localDoc.IsFamilyDocument Then

            Dim resultFile As String

            Dim families As FamilyManager = localDoc.FamilyManager
            Dim fts As FamilyTypeSet = families.Types
            If fts.Size = 0 Then
                MsgBox("You must have at least one defined type to use this command.", MsgBoxStyle.OkOnly)
                Return False
            End If
            Dim fti As FamilyTypeSetIterator = fts.ForwardIterator
            fti.Reset()


            'list of types
            Dim myfamTyps As New SortedList(Of String, FamilyType)

            ' Types are keyed by name, so rows come out in alphabetical order. The first type in
            ' that order is the one used to judge Used or Unused when the parameters are gathered.
            Do While fti.MoveNext
                Dim mytype As Autodesk.Revit.DB.FamilyType = fti.Current
                myfamTyps.Add(mytype.Name, mytype)
            Loop

            'name the parameters that go at the header of the file 


            If famparsList Is Nothing Then
                If myfamTyps.Count = 0 Then
                    Return False
                End If
                Dim myType As FamilyType = myfamTyps.Values(0)

                ' Only type parameters without formulas are offered. With usedParsOnly set,
                ' parameters with no value in that first type are left out.
                Dim pars As SortedList(Of String, FamilyParameter) = getFamilyPars(localDoc, True, True, usedParsOnly, myType)

                If interactive Then
                    Dim strArr() As String = Nothing
                    ' The chosen keys are mapped back through pars to their FamilyParameter
                    ' objects, in the order the dialog returns them.
                    strArr = parsSelect(pars.Keys.ToArray, False, 0, False, "|", "catPick")
                    If strArr Is Nothing Then Return False 'user cancelled
                    famparsList = New List(Of FamilyParameter)
                    For i As Integer = 0 To strArr.GetUpperBound(0)
                        famparsList.Add(pars(strArr(i)))
                    Next
                Else
                    If famparsList Is Nothing Then famparsList = New List(Of FamilyParameter)
                    For Each fp In pars.Values
                        famparsList.Add(fp)
                    Next
                End If


            End If

            ' VB array sizes are upper bounds, so this makes one more row than there are types and
            ' one more column than there are parameters. Row 0 is the header and column 0 holds
            ' the type names, which leaves cell (0,0) unset.
            Dim data(fts.Size, famparsList.Count) As String

            'write header describing the data structure
            'parameter definition name##revit display units

            For idx As Integer = 0 To famparsList.Count - 1
                Dim fp As FamilyParameter = famparsList(idx)
                Dim idef As Definition = fp.Definition
                Dim dtype As ForgeTypeId = idef.GetDataType

                Dim autodescDatatype As String = "OTHER"
                Try
                    autodescDatatype = UnitUtils.GetTypeCatalogStringForSpec(idef.GetDataType)
                Catch ex As Exception

                End Try

                Dim autodeskUnits As String = ""
                If fp.StorageType.Equals(StorageType.Double) Then
                    autodeskUnits = UnitUtils.GetTypeCatalogStringForUnit(fp.GetUnitTypeId())
                End If
                Dim pdtype As ForgeTypeId = idef.GetDataType
                ' Header cells read Name##SPEC##UNITS, for example Width##LENGTH##MILLIMETERS.
                ' UNITS stays blank for non-double storage, and SPEC stays OTHER when the spec has
                ' no catalog string.
                Dim myformat As String = "##" & autodescDatatype & "##" & autodeskUnits

                'overwrite for special cases
                If pdtype.Equals(Autodesk.Revit.DB.SpecTypeId.String.Text) Or pdtype.Equals(Autodesk.Revit.DB.SpecTypeId.String.MultilineText) Then myformat = "##OTHER##"
                If pdtype.Equals(Autodesk.Revit.DB.SpecTypeId.String.Url) Then myformat = "##OTHER##"


                data(0, idx + 1) = idef.Name & myformat
            Next

            'write the data
            Dim ityp As Integer = 1
            For Each mytype As FamilyType In myfamTyps.Values
                ' Quotes inside the type name are doubled for CSV, and a blank name is written as
                ' Typical.
                data(ityp, 0) = mytype.Name.Replace("""", """""") 'type
                If String.IsNullOrWhiteSpace(data(ityp, 0)) Then data(ityp, 0) = "Typical"
                For iparam As Integer = 0 To famparsList.Count - 1
                    Dim v As String = ""
                    Dim fp As FamilyParameter = famparsList(iparam)

                    Select Case fp.StorageType
                        Case StorageType.String : v = mytype.AsString(fp)
                        Case StorageType.Double
                            ' Currency values are taken as their formatted display string. Other
                            ' doubles are converted from Revit internal units into the parameter's
                            ' display unit, so 0.5 internal feet shown in millimetres becomes
                            ' 152.4. A double with no value is written as 0.
                            If fp.GetUnitTypeId = UnitTypeId.Currency Then
                                v = mytype.AsValueString(fp)
                            Else
                                Dim fu As ForgeTypeId = fp.GetUnitTypeId
                                If mytype.HasValue(fp) Then
                                    v = UnitUtils.ConvertFromInternalUnits(mytype.AsDouble(fp), fu)
                                Else
                                    v = ""
                                End If
                            End If
                            If String.IsNullOrWhiteSpace(v) Then v = "0"


                        Case StorageType.Integer
                            ' Unlike a double, an integer without a value stays empty rather than
                            ' becoming 0.
                            If Not mytype.HasValue(fp) Then
                                v = ""
                            Else
                                v = mytype.AsInteger(fp)
                                If String.IsNullOrWhiteSpace(v) Then v = "0"
                            End If
                        Case StorageType.ElementId
                            v = mytype.AsElementId(fp).ToString
                        Case Else
                            v = "NA"
                    End Select

                    'patch for carriage return
                    If v Is Nothing Then
                        v = ""
                    End If
                    ' Carriage returns are doubled, and then myWrap wraps the value in quotes.
                    v = v.Replace(vbCr, vbCr & vbCr)
                    data(ityp, iparam + 1) = myWrap(v, """", True, True)
                Next

                ityp += 1
            Next

            ' The family path with its last extension replaced, so C:\Fam\Door.rfa becomes
            ' C:\Fam\Door.txt. A path with no dot makes Substring throw.
            resultFile = localDoc.PathName.Substring(0, localDoc.PathName.LastIndexOf(".")) & ".txt"

            Dim ls As String = arrayToString(data, vbCrLf, ",", False, False)
            ' The array is written with comma separators and CRLF row endings, and overWrite is
            ' passed on.
            Call textFileWrite(resultFile, data, False, False, overWrite, True, ",", vbCrLf)
            If openFile Then ArNotepad(resultFile)

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Lists family parameters keyed by "group label : name : Used/Unused", in sorted key order.
    ''' typesOnly skips instance parameters and ignoreFormulas skips formula-driven ones. A
    ''' parameter is Unused only when typFam is given and has no value for it. With ignoreNull set,
    ''' those parameters are dropped, so every remaining key ends in Used.
    ''' </summary>
    Public Shared Function getFamilyPars(doc As Document _
                                         , Optional typesOnly As Boolean = True _
                                         , Optional ignoreFormulas As Boolean = True _
                                         , Optional ignoreNull As Boolean = False _
                                         , Optional ByVal typFam As FamilyType = Nothing _
                                         ) As SortedList(Of String, FamilyParameter)

        Dim rval As New SortedList(Of String, FamilyParameter)
        For Each fp As FamilyParameter In doc.FamilyManager.Parameters
            Dim isType As Boolean = Not fp.IsInstance
            Dim isFormula As Boolean = fp.IsDeterminedByFormula

            If typesOnly And Not isType Then Continue For
            If ignoreFormulas And isFormula Then Continue For

            Dim ISV As Boolean = typFam Is Nothing OrElse typFam.HasValue(fp)
            If ignoreNull And typFam IsNot Nothing Then
                If Not typFam.HasValue(fp) Then Continue For
            End If

            Dim useStatus As String = "Used"
            If Not ISV Then useStatus = "Unused"

            rval.Add(LabelUtils.GetLabelFor(fp.Definition.ParameterGroup) & " : " & fp.Definition.Name & " : " & useStatus, fp)
        Next
        Return rval
    End Function

    ''' <summary>
    ''' Derives the same .txt path as createCatFile and stops unless fileOverwrite returns True.
    ''' When backup is set, an existing file is copied to &lt;name&gt;.txt.bak, replacing any
    ''' earlier backup, and a failed copy aborts with a message. In every other case it returns
    ''' True.
    ''' </summary>
    Public Shared Function chkCatalogFile(doc As Document, Optional backup As Boolean = False) As Boolean
        Dim resultFile As String = doc.PathName.Substring(0, doc.PathName.LastIndexOf(".")) & ".txt"
        If Not fileOverwrite(resultFile, False, False) Then Return False

        'backup file if needed
        If IO.File.Exists(resultFile) Then
            If backup Then
                Try
                    System.IO.File.Copy(resultFile, resultFile & ".bak", True)
                    MsgBox("File backed up to " & resultFile & ".bak")
                    Return True
                Catch ex As Exception
                    MsgBox("Unable to backup file. Process Aborted.")
                    Return False
                End Try
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Splits the first line of each file on commas, sorts the pieces, and writes them to
    ''' c:\temp\f1.txt and c:\temp\f2.txt. No value is returned.
    ''' </summary>
    Public Shared Function compFiles(Optional f1 As String = "c:\temp\light1.txt", Optional f2 As String = "c:\temp\ok.txt") As String
        Dim l1 As List(Of String) = textFileReadLines(f1, False).First.Split(",").ToList
        Dim l2 As List(Of String) = textFileReadLines(f2, False).First.Split(",").ToList
        l1.Sort()
        l2.Sort()

        textFileWrite("c:\temp\f1.txt", l1.ToArray, False, False, False, False)
        textFileWrite("c:\temp\f2.txt", l2.ToArray, False, False, False, False)
    End Function

End Class
