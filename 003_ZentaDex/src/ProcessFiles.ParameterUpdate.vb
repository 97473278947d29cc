' Reads CSV parameter reports and writes their values back into Revit family files, builds a
' sorted text style spreadsheet from a report, and handles shared parameter files, parameter
' renaming or replacement, and file name prefixes. parValUpdate opens each family listed in the
' table and points MYactiveDoc.doc and fdoc_shared at it before initTrans. It wraps the edits in
' transStart/transStop, saves over the file and closes it. At the end it restores the caller's
' document and UI document and calls initTrans again. Messages build up in errlogString and are
' shown through ZentaDex.Utils.errorLog once processing finishes or aborts.
Option Strict Off
Option Explicit On
Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit
Imports System.Collections.Generic

Imports System.Windows.Forms

Partial Public Class ProcessFiles
    Implements Autodesk.Revit.UI.IExternalCommand


    ''' <summary>
    ''' Set by setSharedParameterFile from app.OpenSharedParameterFile after the application's
    ''' shared parameter file name has been changed.
    ''' </summary>
    Private m_sharedFile As DefinitionFile

    ''' <summary>
    ''' Expects row 0 to hold parameter names, column 0 family file paths, column 1 "all",
    ''' "multiplecategories" or a type name, and columns 2 onward the values. Returns True when the
    ''' loop completes or stops on a read-only parameter, and False for a missing CSV, an empty
    ''' table or a user abort.
    ''' </summary>
    Private Function parValUpdate(fname As String, Optional localDoc As Document = Nothing) As Boolean
        parValUpdate = Nothing
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not File.Exists(fname) Then
            Autodesk.Revit.UI.TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim exceltable(,) As String
        Dim excelTitle As String = ""
        Dim status As Boolean = False
        exceltable = ExcelReadCSV(fname, 0, 0, False, -1, excelTitle, status)
        ' parValUpdate still holds its default value here, so a True status from the reader
        ' returns False.
        If status Then Exit Function
        If exceltable Is Nothing Then
            MsgBox("No Family Parameter details found. Try scanning at a more detailed level.")
            Return False
        End If
        ' Strips everything from the first "|" in each header, so a header such as
        ' "Width|Dimensions" becomes the parameter name "Width".
        For i = 0 To exceltable.GetUpperBound(1)
            If exceltable(0, i).Contains("|") Then
                exceltable(0, i) = Left(exceltable(0, i), exceltable(0, i).IndexOf("|"))
            End If
        Next
        Dim currentActiveFamilyDoc As Document = localDoc
        Dim currentActiveUIDoc As UIDocument = MYactiveUIDoc.uidoc

        Dim pform = New ProgressForm
        pform.HelpButton = True
        pform.Show()
        pform.pBar.Minimum = 0
        ' Data rows run from 1 to the upper bound and each row steps the bar once, so the bar
        ' reaches its maximum on the last row.
        pform.pBar.Maximum = exceltable.GetUpperBound(0)
        pform.pBar.Step = 1
        myBringToFront(pform)
        Dim fcount = 0
        Dim readOnlyAbort As Boolean = False
        ' Row 0 is skipped because it holds the parameter names.
        For j = 1 To exceltable.GetUpperBound(0)
            Dim filename As String = exceltable(j, 0)
            Dim familyType As String = exceltable(j, 1)
            errlogString = errlogString & vbCrLf & "Processing " & filename & vbCrLf
            If Not authCounter(4, 10, j) Then
                Exit For
            End If
            pform.pBar.PerformStep()
            pform.label.Text = filename & " : " & familyType

            Try

                ' existingPathForm gives the resolved path, or Nothing. When it returns Nothing
                ' the row is logged and skipped without opening anything.
                Dim foundName As String = existingPathForm(filename)
                If foundName Is Nothing Then
                    errlogString = errlogString & "File " & Chr(34) & filename & Chr(34) & " was not found." & vbCrLf
                    System.Windows.Forms.Application.DoEvents()
                    Continue For
                End If
                filename = foundName

                ' When the row names the document the caller passed in, that open document is
                ' reused. Every other file is opened through the application and closed again
                ' later in the row.
                If filename.ToLower = localDoc.PathName.ToLower Then
                    fdoc_shared = localDoc
                Else
                    fdoc_shared = Nothing
                    fdoc_shared = app.OpenDocumentFile(filename)
                End If
                MYactiveDoc.doc = fdoc_shared
                MYactiveFam.famDoc = fdoc_shared
                initTrans()

                ' Non-family documents are rejected after initTrans. The transaction helpers are
                ' stopped and the file is closed without saving, unless it is the caller's
                ' document.
                If Not fdoc_shared.IsFamilyDocument Then
                    errlogString = errlogString & errFiller & filename & " is not a family file" & vbCrLf
                    transStop(True, False)
                    If fdoc_shared.PathName <> localDoc.PathName Then fdoc_shared.Close(False)
                    Continue For
                End If
                MYactiveDoc.doc = fdoc_shared
                fcount += 1
                Dim famMgr As FamilyManager = fdoc_shared.FamilyManager
                ' Start myTransaction

                transStart("FamProc")

                ' For "all" and "multiplecategories", each column is handed to
                ' getSetParValForAllTypes. The values "NA", "null" and "Null" mean the column is
                ' left untouched.
                If familyType.ToLower = "all" Or familyType.ToLower = "multiplecategories" Then
                    errlogString = errlogString & errFiller & "Processing All Family Types" & vbCrLf
                    For i = 2 To exceltable.GetUpperBound(1)

                        Dim newParval As String = exceltable(j, i)
                        Dim parName As String = exceltable(0, i)

                        If Not (newParval = "NA" Or newParval = "null" Or newParval = "Null") Then
                            getSetParValForAllTypes(fdoc_shared, fdoc_shared.FamilyManager.Parameters, parName, newParval)
                        End If
                    Next
                Else
                    Dim famTypeName = exceltable(j, 1)
                    ' If no type matches, fmtyp.Name throws on the next line, and the outer Catch
                    ' logs the row as a failure.
                    Dim fmtyp As FamilyType = setCurrentFamilyType(famTypeName)
                    errlogString = errlogString & errFiller & "Processing Family Type: " & fmtyp.Name & vbCrLf
                    For i = 2 To exceltable.GetUpperBound(1)

                        Dim newParval = exceltable(j, i)
                        If Not (newParval = "NA" Or newParval = "null" Or newParval = "Null") Then

                            Dim parName = exceltable(0, i)
                            Dim fampar As FamilyParameter = famMgr.get_Parameter(parName)
                            If fampar Is Nothing Then
                                errlogString = errlogString & errFiller & "Parameter " & parName & " does not exist in this file." & vbCrLf
                            Else
                                ' A read-only parameter stops the whole run. The transaction is
                                ' stopped and a non-local file is closed with saving. The flag
                                ' then ends the row loop through the check after the column loop,
                                ' and the function still returns True.
                                If fampar.IsReadOnly Then
                                    transStop(True, False)
                                    If fdoc_shared.PathName <> localDoc.PathName Then fdoc_shared.Close(True)
                                    MsgBox("Trying to set a READ ONLY parameter, " & parName & ". Processing aborted.")
                                    readOnlyAbort = True
                                    Exit For
                                End If

                                ' FamilyManager.Set and SetFormula act on the current type, so the
                                ' target type is selected before each write.
                                famMgr.CurrentType = fmtyp

                                Dim fmformula As String = ""
                                ' A value beginning with "formula" is treated as a formula. Mid
                                ' from position 9 drops the first eight characters, so
                                ' "formula=Width*2" sets the formula "Width*2".
                                If newParval.ToLower.IndexOf("formula") = 0 Then
                                    Dim innerfamPar As FamilyParameter = famMgr.get_Parameter(parName)
                                    fmformula = Mid(newParval, 9)
                                    If Not innerfamPar Is Nothing Then
                                        Try
                                            famMgr.SetFormula(innerfamPar, fmformula)
                                        Catch ex As Exception
                                            errlogString = errlogString & errFiller & "Failed setting parameter " & parName & " to formula " & fmformula & vbCrLf & ex.Message & vbCrLf
                                        End Try
                                    Else
                                        errlogString = errlogString & errFiller & "Failed setting parameter " & parName & ". Does not exist." & vbCrLf
                                    End If
                                Else
                                    Select Case fampar.StorageType
                                        Case StorageType.String
                                            famMgr.Set(fampar, newParval)
                                            errlogString = errlogString & errFiller & parName & " set to " & newParval & vbCrLf
                                        Case StorageType.Double
                                            setFamPartoDoubleVal(famMgr, fampar, newParval)
                                            errlogString = errlogString & errFiller & parName & " set to " & newParval & vbCrLf
                                        Case StorageType.Integer
                                            ' With Option Strict Off the numbers are stored back
                                            ' into the string. For example, "True" becomes "1" and
                                            ' then CInt gives 1; any other non-numeric text makes
                                            ' CInt throw into the outer Catch.
                                            If LCase(newParval) = "false" Then newParval = 0
                                            If LCase(newParval) = "true" Then newParval = 1
                                            famMgr.Set(fampar, CInt(newParval))
                                            errlogString = errlogString & errFiller & parName & " set to " & newParval & vbCrLf
                                        Case StorageType.ElementId
                                            ' The replacement element is found by the runtime type
                                            ' name of the element the parameter currently
                                            ' references, together with the new name. A negative
                                            ' id means nothing is referenced, so the value cannot
                                            ' be resolved and is only logged.
                                            Dim elementId = fmtyp.AsElementId(fampar)
                                            If elementId.IntegerValue >= 0 Then

                                                Try
                                                    Dim etname As String = fdoc_shared.GetElement(elementId).Name
                                                Catch ex As Exception
                                                    writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                                                End Try
                                                Dim typ = fdoc_shared.GetElement(elementId)

                                                Dim ntid As ElementId = getsetElementIdbyTypeandName(typ.GetType.Name(), newParval, fdoc_shared)

                                                Try
                                                    famMgr.Set(fampar, ntid)
                                                    errlogString = errlogString & errFiller & parName & " set to " & newParval & vbCrLf
                                                    Dim etname As String = fdoc_shared.GetElement(elementId).Name
                                                Catch ex As Exception
                                                    errlogString = errlogString & errFiller & "Failed in setting " & parName & " to " & newParval & vbCrLf & ex.Message & ex.StackTrace & vbCrLf
                                                End Try
                                            Else
                                                errlogString = errlogString & errFiller & "Failed in setting " & parName & " to " & newParval & ". Unable to handle this parameter type " & fampar.StorageType & vbCrLf
                                            End If
                                    End Select
                                End If
                            End If
                        End If
                    Next
                    If readOnlyAbort Then Exit For
                End If
                ' End the Transaction
                ' End of Transactiongroup
                transStop(True, False)

                ' The family is saved over its own path with overwrite enabled. A non-local file
                ' is then closed without saving, since it was just saved.
                Dim saveAsOptions As New SaveAsOptions
                saveAsOptions.OverwriteExistingFile = True
                fdoc_shared.SaveAs(fdoc_shared.PathName, saveAsOptions)
                If fdoc_shared.PathName.ToLower <> localDoc.PathName.ToLower Then fdoc_shared.Close(False)
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                errlogString = errlogString & errFiller & "Failure in processing : " & exceltable(j, 0) & vbCrLf & ex.Message & ex.StackTrace & vbCrLf
                transStop(True, False)
                If fdoc_shared IsNot Nothing AndAlso fdoc_shared.PathName.ToLower <> localDoc.PathName.ToLower Then fdoc_shared.Close(False)
                Continue For
            End Try
            ' The abort flag is checked only between rows. Aborting restores the caller's document
            ' and UI document like a normal finish, but returns False.
            If ZentaDex.Utils.Abort Then
                pform.Close()
                parValUpdate = False
                errlogString = errlogString & errFiller & "Aborted" & vbCrLf

                MYactiveDoc.doc = localDoc
                MYactiveUIDoc.uidoc = currentActiveUIDoc
                initTrans()

                ZentaDex.Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log")

                Exit Function
            End If
        Next
        pform.Close()
        ZentaDex.Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log")

        parValUpdate = True
        MYactiveDoc.doc = localDoc
        MYactiveUIDoc.uidoc = currentActiveUIDoc
        initTrans()
        Exit Function
    End Function

    ''' <summary>
    ''' Writes a new spreadsheet for the text style rows of a report and opens it in the default
    ''' application. If the output already exists, getOpenRegenResponse decides the outcome.
    ''' Response 1 deletes and rebuilds it, 2 opens the existing file and returns False, and
    ''' anything else returns False.
    ''' </summary>
    Public Shared Function textstylesort(fname As String) As Boolean
        textstylesort = Nothing
        If Not File.Exists(fname) Then
            Autodesk.Revit.UI.TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If


        Dim exceltable(,) As String
        Dim tableFound As Boolean = False
        Dim excelTitle As String = ""
        Dim status As Boolean = False
        Dim newexcelfname = cntrlDirectory & excelFileName("exiTextStyle")
        If File.Exists(newexcelfname) Then
            Select Case getOpenRegenResponse()
                Case 1
                    Try
                        File.Delete(newexcelfname)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return False
                    End Try
                Case 2
                    Call openFileInDefApp(newexcelfname)
                    Return tableFound
                Case Else
                    Return False
            End Select
        End If
        tableFound = True ' set to true because old table deleted.
        ' A True status leaves textstylesort at its default False and ends the function.
        exceltable = ExcelReadCSV(fname, 0, 0, False, 2, "System Family Parameter", status)
        If status Then Exit Function
        If exceltable Is Nothing Then
            MsgBox("No Text Style information found. Try scanning at a more detailed level.")
            Return False
        End If
        Dim tsList As New SortedList
        Dim tsCount = 0
        Dim delim = "{"
        Try

            ' Keeps only rows whose column 2 is "System Family Parameter" and whose column 4 is
            ' not "Name", the label that header rows carry. Any exception ends the scan silently,
            ' keeping the rows already collected.
            For i = 0 To UBound(exceltable, 1)
                If exceltable(i, 2) = "System Family Parameter" And exceltable(i, 4) <> "Name" Then
                    ' The key joins column 4 and column 1, so a second row with the same style
                    ' name and family type is ignored and the first one wins.
                    If Not tsList.ContainsKey((exceltable(i, 4) & exceltable(i, 1))) Then
                        Dim txtVal = ""
                        For j = 5 To exceltable.GetUpperBound(1)
                            txtVal = txtVal & delim & exceltable(i, j)
                        Next
                        ' The stored line is column 4, column 1, then columns 5 to the end, joined
                        ' by "{". The SortedList orders output by the joined key, for example
                        ' "Arial 3mmText".
                        tsList.Add((exceltable(i, 4) & exceltable(i, 1)), (exceltable(i, 4) & delim & exceltable(i, 1) & txtVal))
                        tsCount += 1
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        If tsCount = 0 Then
            MsgBox("No text styles found in report. Rescan at a higher detail level.")
            Return False
        End If
        Dim textString = ""
        ' The header names fifteen "{"-separated columns. stringToArray splits this text on line
        ' breaks and "{" to form the grid for ExcelWrite.
        textString = "Text Style Name{Family Type{Background{Bold{Color{Italic{Leader/Border Offset{Line Weight{Show Border{Tab Size{Text Font{Text Size{Underline{Width Factor{Rename" & vbCrLf
        For i = 0 To tsList.Count - 1
            textString = textString & tsList.GetByIndex(i).ToString & vbCrLf
        Next
        Dim fillArray = stringToArray(textString, False, vbCrLf, delim)

        ExcelWrite(newexcelfname, fillArray)
        Call openFileInDefApp(newexcelfname)
        Return tableFound
    End Function

    ''' <summary>
    ''' Uses the active document's FamilyManager. A shared parameter file must be loadable and the
    ''' source parameter must exist; otherwise the function returns False with no change. The
    ''' optional group name is turned into a display label via getBuiltInParameterGroup and
    ''' LabelUtils. updCatalogFile is called only after a successful replacement.
    ''' </summary>
    Private Function replaceWithSharedParameter(parFromName As String, parToName As String, Optional parGroup As String = Nothing) As Boolean
        m_manager = MYactiveDoc.doc.FamilyManager
        If Not setSharedParameterFile(m_sharedFilePath) Then
            Return False
        End If


        Dim parameter = getFamilyParameter(parFromName, MYactiveDoc.doc.FamilyManager.Parameters)
        If parameter Is Nothing Then
            Return False
        End If

        Dim groupName As String = Nothing
        If parGroup IsNot Nothing Then
            groupName = LabelUtils.GetLabelFor(getBuiltInParameterGroup(parGroup))
        End If

        If Not replaceSharedParameter(parameter, parToName, groupName) Then
            MsgBox("Failed to add " & parToName)
            Return False
        End If
        updCatalogFile(MYactiveDoc.doc, parFromName, parToName)
        Return True
    End Function

    ''' <summary>
    ''' noSuchParameter is only ever set to True, and only when the lookup fails, so callers must
    ''' reset it between calls. A failed rename is logged and skips updCatalogFile.
    ''' </summary>
    Private Function renameFamilyParameter(parFromName As String, parToName As String, Optional newval As String = Nothing, _
                                         Optional localDoc As Document = Nothing, _
                                         Optional ByRef noSuchParameter As Boolean = False) As Boolean

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        m_manager = localDoc.FamilyManager

        Dim parameter = getFamilyParameter(parFromName, localDoc.FamilyManager.Parameters)
        If parameter Is Nothing Then noSuchParameter = True : Return False
        Try
            m_manager.RenameParameter(parameter, parToName)
            updCatalogFile(localDoc, parFromName, parToName)
            Return True
        Catch ex As Exception
            errlogString = errlogString & errFiller & _
            "Failed to rename family parameter " & parameter.Definition.Name & " to " & parToName & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The loop body runs at most once. It prompts for a file and either continues when the chosen
    ''' path exists or returns False. m_sharedFilePath changes only after the application accepts
    ''' the file and opening it does not throw.
    ''' </summary>
    Private Function setSharedParameterFile(filepath As String) As Boolean

        While Not File.Exists(filepath)
            filepath = browseForFile("SharedPars.txt", _
                Command.arData, "Select an shared parameters files", , False, _
                                       "Text", "txt")
            If File.Exists(filepath) Then Exit While
            Return False
        End While

        Try
            app.SharedParametersFilename = filepath
            m_sharedFile = app.OpenSharedParameterFile()
            m_sharedFilePath = filepath
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Uses the shared parameter file already set on the family document's application. If none can
    ''' be opened, it asks for one and returns Nothing when the chosen path does not exist.
    ''' </summary>
    Public Shared Function getSharedParameterDefinitionFromCurrentSharedParFile(pName As String, Optional gname As String = "") As Autodesk.Revit.DB.Definition

        Dim defFile As DefinitionFile
        defFile = MYactiveFam.famDoc.Application.OpenSharedParameterFile
        If defFile Is Nothing Then
            Dim filepath = browseForFile("SharedPars.txt", _
                Command.arData, "Select an shared parameters files", , False, _
                                       "Text", "txt")
            If File.Exists(filepath) Then
                MYactiveFam.famDoc.Application.SharedParametersFilename = filepath
                defFile = MYactiveFam.famDoc.Application.OpenSharedParameterFile
            Else
                Return Nothing
            End If
        End If

        Dim dfg As DefinitionGroups = defFile.Groups
        For Each deg As DefinitionGroup In dfg
            ' And binds tighter than Or, so an empty gname searches every group, and otherwise
            ' only groups whose names match ignoring case. The first definition whose name matches
            ' pName ignoring case is returned.
            If gname <> "" And LCase(deg.Name) = LCase(gname) Or gname = "" Then
                For Each df As Autodesk.Revit.DB.Definition In deg.Definitions
                    If df.Name.ToLower = pName.ToLower Then
                        Return df
                    End If
                Next
            End If
        Next
        Return Nothing

    End Function
 
    ''' <summary>
    ''' renameFams pairs a category pattern in column 0 with a prefix in column 1. Scanning stops at
    ''' the first exact match (ignoring case) or the first wildcard match. An "else"/"correct" row
    ''' lets the category itself serve as the prefix when nothing else matches.
    ''' </summary>
    Public Function simpleFunctionalTypeFileName(currentFileCat As String, exiFileName As String) As String
        Dim newName As String
        Dim useName As String
        Dim correctCat As Boolean = False
        For i As Integer = 0 To renameFams.GetUpperBound(0)
            If currentFileCat.ToLower = renameFams(i, 0).ToLower Then
                newName = renameFams(i, 1)
                Exit For
            ElseIf renameFams(i, 0).Contains("*") Then
                ' The stars are removed and the rest is matched as a case-sensitive substring. For
                ' example, a row "Door*" with prefix "DR" matches category "Doors", and "Main.rfa"
                ' becomes "DR-Main.rfa".
                Dim pat As String = renameFams(i, 0).Replace("*", "")
                If currentFileCat.Contains(pat) Then
                    newName = renameFams(i, 1)
                    Exit For
                End If
            ElseIf renameFams(i, 0).ToLower.Equals("else") And renameFams(i, 1).ToLower.Equals("correct") Then
                correctCat = True
            End If
        Next
        If newName = "" And correctCat Then newName = currentFileCat
        ' A file name that already starts with the prefix is returned unchanged, so applying the
        ' function twice does not add the prefix again.
        If InStr(exiFileName, newName) = 1 Then
            useName = exiFileName
        Else
            useName = newName & "-" & exiFileName
        End If
        Return useName
    End Function
End Class
