Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Replace Text: replaces a piece of text in the names of the project's types and elements and in
''' their text parameter values, as the batchTextForm dialog asks. ProcessFiles runs the same
''' replacement over each file from the rows of its text replacement control file.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class batchText
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim frm As New batchTextForm
        If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Return Result.Cancelled
        If String.IsNullOrEmpty(frm.tbFrom.Text) Then Return Result.Cancelled
        Dim log As String = replacestringsinall(MYactiveDoc.doc, frm.tbFrom.Text, frm.tbTo.Text, frm.cbPars.Checked, frm.cbTypes.Checked, frm.cbElem.Checked, frm.cbIgnoreCase.Checked, "")
        If log = "" Then log = "Nothing found{" & frm.tbFrom.Text & "{{}"
        advancedErrorlogbox(log, "Replace Text Log", "OK", "{", "}", "Item{Name{Old{New", False, "REPLACE TEXT")
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Replaces findStr by replaceStr (a leading ^ or trailing $ ties it to the start or end) in
    ''' the names of the element types (types), of the other elements (elems) and in the text
    ''' parameter values of both (pars). Each change gives a row "kind{name{old{new}"; items that
    ''' can't be changed are added to failLog.
    ''' </summary>
    Public Shared Function replacestringsinall(ByVal doc As Document, ByVal findStr As String, ByVal replaceStr As String,
                                               ByVal pars As Boolean, ByVal types As Boolean, ByVal elems As Boolean, ByVal ignoreCase As Boolean,
                                               Optional ByRef failLog As String = "") As String
        If doc Is Nothing OrElse String.IsNullOrEmpty(findStr) Then Return ""
        If replaceStr Is Nothing Then replaceStr = ""
        Dim log As String = ""
        Dim started As Boolean = False
        Dim t As New Transaction(doc, "Replace Text")
        If Not doc.IsModifiable Then
            t.Start()
            started = True
        End If
        Dim allTypes As IList(Of Element) = New FilteredElementCollector(doc).WhereElementIsElementType.ToElements
        Dim allElems As IList(Of Element) = New FilteredElementCollector(doc).WhereElementIsNotElementType.ToElements
        For Each isType As Boolean In {True, False}
            For Each e As Element In If(isType, allTypes, allElems)
                Dim newVal As String = Nothing
                If (isType And types) Or (Not isType And elems) Then
                    If wildMatchAndReplace(e.Name, findStr, replaceStr, ignoreCase, newVal) Then
                        Try
                            Dim oldName As String = e.Name
                            e.Name = newVal
                            log &= If(isType, "Type", "Element") & "{" & oldName & "{" & oldName & "{" & newVal & "}"
                        Catch ex As Exception
                            failLog &= "Unable to rename " & e.Name & ": " & ex.Message & "}"
                        End Try
                    End If
                End If
                If pars Then
                    For Each p As Parameter In e.Parameters
                        If p.StorageType <> StorageType.String OrElse p.IsReadOnly Then Continue For
                        Dim val As String = p.AsString
                        If wildMatchAndReplace(val, findStr, replaceStr, ignoreCase, newVal) Then
                            Try
                                p.Set(newVal)
                                log &= "Parameter{" & e.Name & ":" & p.Definition.Name & "{" & val & "{" & newVal & "}"
                            Catch ex As Exception
                                failLog &= "Unable to set " & e.Name & ":" & p.Definition.Name & ": " & ex.Message & "}"
                            End Try
                        End If
                    Next
                End If
            Next
        Next
        If started Then t.Commit()
        Return log
    End Function

    ''' <summary>
    ''' True, with the changed text in newVal, when val holds findStr (a leading ^ or trailing $
    ''' ties it to the start or end) and replacing it changes val.
    ''' </summary>
    Public Shared Function wildMatchAndReplace(ByVal val As String, ByVal findStr As String, ByVal replaceStr As String, ByVal ignoreCase As Boolean,
                                               Optional ByRef newVal As String = Nothing) As Boolean
        newVal = val
        If String.IsNullOrEmpty(val) OrElse String.IsNullOrEmpty(findStr) Then Return False
        If findStr = "^" OrElse findStr = "$" OrElse findStr = "^$" Then Return False
        newVal = repString(val, findStr, replaceStr, False, ignoreCase)
        Return newVal <> val
    End Function

End Class
