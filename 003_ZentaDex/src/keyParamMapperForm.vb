' Keeps the form's size and four text fields (prefix, suffix, replace-from, replace-to) saved and
' restored under the "KeyPar" group, and turns grid rows into a string table for parameter export.
' The constructor attaches growForm to the grid, sets the help file and loads saved values with
' setvars(False). Closing the form writes them back with setvars(True). The shared
' pardGViewtoStringArray works on any DataGridView passed in, reading columns 1, 2, 4 and 5.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB

Public Class keyParamMapperForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Dim formGrower As New growForm(Me, dgView, False, Nothing, True)

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
        Dim sharedParsFile As Autodesk.Revit.DB.DefinitionFile = Utils.getSharedParsFile(Nothing, False)
        If Not sharedParsFile Is Nothing Then
            sharedParsFile.Filename.ToString()
        End If
    End Sub

    ''' <summary>
    ''' A mode of False loads the saved window size and field texts, and True saves them; the suffix
    ''' is given "_Tag" as its default value.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Utils.getSetStrVar("KeyPar", tbPrefix.Text, "Pre", mode, "", False, Nothing)
        Utils.getSetStrVar("KeyPar", tbSuffix.Text, "Suf", mode, "_Tag", False, Nothing)
        Utils.getSetStrVar("KeyPar", tbRepFrm.Text, "Frm", mode, "", False, Nothing)
        Utils.getSetStrVar("KeyPar", tbRepTo.Text, "To", mode, "", False, Nothing)
    End Sub

    Private Sub paramManagerForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    ''' <summary>
    ''' Joins each cell's myValue with "{" and trims every trailing brace, so values "a", "b", ""
    ''' give "a{b".
    ''' </summary>
    Private Function rowToString(ByVal row As DataGridViewRow)
        Dim vals As String = ""
        For Each cell As DataGridViewCell In row.Cells
            vals = vals & cell.myValue & "{"
        Next
        Return vals.trimEnd("{")

    End Function

    ''' <summary>
    ''' Unless onlySelected is True, every row is selected first, so the caller's selection changes.
    ''' Each kept row yields eight strings.
    ''' </summary>
    Shared Function pardGViewtoStringArray(ByRef dGrid As DataGridView,
                                           Optional ByVal onlySelected As Boolean = False) As String(,)

        ' An empty grid returns Nothing, not an empty array.
        If dGrid.Rows.Count - 1 < 0 Then
            Return Nothing
        End If

        If Not onlySelected Then
            For Each row As DataGridViewRow In dGrid.Rows
                row.Selected = True
            Next

        End If

        With dGrid
            Dim selrows As DataGridViewSelectedRowCollection = dGrid.SelectedRows
            Dim count As Long = selrows.Count - 1
            ' The array is sized by the selected count before filtering, so skipped rows leave
            ' trailing entries as Nothing; with 5 rows selected and 2 skipped, indices 3 and 4
            ' stay empty.
            Dim strAr(count, 7) As String
            Dim i As Integer = 0
            Dim pars As New SortedSet(Of String)

            For row As Integer = 0 To count
                ' Only rows whose column 2 value has at least 20 characters are kept, and the
                ' SortedSet drops repeats of that value.
                If Not selrows(row).Cells(2).Value.Length < 20 Then
                    If Not pars.Contains(selrows(row).Cells(2).Value) Then
                        pars.Add(selrows(row).Cells(2).Value)
                        strAr(i, 0) = "PARAM"
                        strAr(i, 1) = selrows(row).Cells(2).Value
                        strAr(i, 2) = selrows(row).Cells(1).Value
                        strAr(i, 3) = selrows(row).Cells(5).Value.ToString.ToUpper
                        strAr(i, 4) = ""
                        strAr(i, 5) = "1"
                        ' Compared as lowercase text, so "True" or "TRUE" gives "1" and anything
                        ' else gives "0".
                        If selrows(row).Cells(4).Value.ToString.ToLower.Equals("true") Then
                            strAr(i, 6) = "1"
                        Else
                            strAr(i, 6) = "0"
                        End If
                        strAr(i, 7) = selrows(row).Cells(1).Value
                        i += 1
                    End If
                End If
            Next

            pardGViewtoStringArray = strAr

        End With

    End Function

End Class
