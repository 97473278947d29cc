' Builds a Revit text-note legend that lists the project's materials, one formatted line per
' material, ordered by material name. Execute stores the active UI document in the shared mdoc
' field and then calls MaterialLegend, which reads it. MaterialLegend shows a MaterialsForm dialog
' in a loop until the user either picks a point for a new note or picks an existing text note to
' overwrite. It then formats every qualifying material with the parameter array taken from the
' form, joins the lines and writes the note between transStart and transStop calls.
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports System.Windows
Imports ZentaDex.Utils
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class MatLegend
    Implements IExternalCommand

    Public Shared csvFile As String = Command.arSaveTo & "mats.xlsx"
    ''' <summary>
    ''' Set by Execute before MaterialLegend runs, so MaterialLegend must not be called before it is
    ''' assigned.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Dim slist As New SortedList
    Public Shared app As ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application
        Dim app As ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uiapp.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()
        MaterialLegend()

        Dim _restart = True
        Dim _docModified As Boolean = False
        transStop(_restart, _docModified, False)

        Return Result.Succeeded
    End Function
    Private Sub MaterialLegend()
        Dim doc As Document = mdoc.Document

        ' Family documents are rejected before any transaction is opened, so nothing needs closing
        ' here.
        If mdoc.Document.IsFamilyDocument Then
            MsgBox("Cannot create legend in Family document.")
            Exit Sub
        End If

        Dim htext As String = "Materials List" & vbCrLf
        Dim useHeader = False

        Dim frm As New MaterialsForm
        ' Each early exit from the dialog loop below, whether Cancel or an exception, calls
        ' transStop before returning.
        transStart("MaterialNote", False)
        Dim _codesOnly As Boolean = True
        Dim update As Boolean = False
        Dim pArry As String(,)
        Dim tNoteType As ElementId = ElementId.InvalidElementId
        Dim types As List(Of TextNoteType)
        Dim slist As SortedList
        Dim lNote As String
        Dim pt0 As XYZ
        Dim tnote As TextNote = Nothing
        ' A missing text style, a cancelled pick in update mode, or an update pick that returns
        ' nothing sends the user back to the dialog; only a successful pick leaves the loop.
        Do
            Dim res As Windows.Forms.DialogResult = frm.ShowDialog()

            If (Windows.Forms.DialogResult.OK = res) Then
                ' Update mode depends on which button had focus when OK closed the form. Nothing
                ' resets update to False, so once set it stays set for later passes.
                If frm.ActiveControl.Equals(frm.cmdUpdate) Then
                    update = True
                End If
                _codesOnly = frm.cbCodesOnly.Checked
                pArry = MaterialsForm.pA
                useHeader = frm.cbHeader.Checked
            Else
                transStop(True, False, False)
                frm.Dispose()
                Exit Sub
            End If
            tNoteType = ElementId.InvalidElementId
            ' Several styles can match the list box text; the first one is used.
            types = getTextNoteTypes(mdoc.Document, frm.lbTextNotes.Text)
            If types.Count > 0 Then
                tNoteType = types.First.Id
            End If

            If tNoteType.Equals(ElementId.InvalidElementId) Then
                MsgBox("Please select a valid Text Style and try again.")

            Else


                ' This local list hides the class-level slist field.
                slist = New SortedList
                lNote = ""
                pt0 = New XYZ(0, 0, 0)
                Try
                    If Not update Then
                        Dim v As View = doc.ActiveView
                        Dim p As Plane = Nothing

                        mySketchPlane(v, p)
                        pt0 = mdoc.Selection.PickPoint("Location of Legend")
                    Else
                        Dim ref As Reference = mdoc.Selection.PickObject(ObjectType.Element, New TextNoteSelectionFilter, "Select existing note")
                        If ref Is Nothing Then
                            Continue Do
                        End If
                        tnote = CType(doc.GetElement(ref.ElementId), TextNote)
                        pt0 = tnote.Coord
                    End If

                Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException When update
                    Continue Do
                Catch ex As Exception
                    MsgBox(ex.Message & ex.StackTrace)
                    Dim _restart = True ' Bool to abort transaction and restart
                    Dim _docModified As Boolean ' Bool to change Change _DocumentModified to desired status
                    transStop(_restart, _docModified, False)
                    frm.Dispose()
                    Exit Sub
                End Try
                Exit Do
            End If
        Loop
        frm.Dispose()

        Dim pt1 = New XYZ(1, 0, 0)
        Dim pt2 = New XYZ(0, 0, 1)
        Dim rErr As String = ""
        Dim t1 As String
        ' Adds one preview string to the header for each row in the first dimension of pArry.
        For i = 0 To pArry.GetUpperBound(0)
            htext = htext & parsFormatForm.bldParPreviewString(pArry, i, Nothing)
        Next
        Dim mdc As List(Of Material) = getAllMats(Nothing)
        For Each mat As Material In mdc
            t1 = GetSetParVal(mat, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

            ' And binds tighter than Or. With codes-only checked, a material whose Mark is blank
            ' is skipped and logged; with it unchecked, every material is listed.
            If _codesOnly And Not String.IsNullOrWhiteSpace(t1) _
                Or Not _codesOnly Then
                lNote = ""
                lNote = getFormattedParValue(mat, pArry, "", Nothing)
                ' Keyed by material name, so a duplicate name keeps its first line, and the legend
                ' is sorted by name rather than by Mark.
                If Not slist.ContainsKey(mat.Name) Then slist.Add(mat.Name, lNote)
            Else
                rErr = rErr & mat.Name & " has no code. Ignored." & vbCrLf
            End If
        Next
        If useHeader Then
            lNote = htext & vbCrLf
        Else
            lNote = ""
        End If


        For i As Integer = 0 To slist.Count - 1
            lNote = lNote & slist.GetByIndex(i).ToString & vbCrLf
        Next
        ' Trim removes the trailing line break left by the last entry.
        lNote = lNote.Trim

        transStart("ZentaDex", False)
        ' tnote is only set in update mode, so the existing note keeps its position and type and
        ' only its text changes.
        If Not tnote Is Nothing Then
            tnote.Text = lNote

        Else

            Dim tNote1 As TextNote
            Dim textNoteOpts As New TextNoteOptions With {
                .HorizontalAlignment = HorizontalTextAlignment.Left,
                    .KeepRotatedTextReadable = True,
                    .Rotation = 0,
                    .TypeId = tNoteType
                    }

            tNote1 = TextNote.Create(mdoc.Document, mdoc.Document.ActiveView.Id, pt0, lNote, textNoteOpts)
            ' The width is applied after the note exists because textNoteWidth measures the
            ' created note.
            myTextNoteWidth(tNote1, textNoteWidth(tNote1, Nothing))
        End If
        Dim halt = True ' Bool to abort transaction and restart
        Dim docMod As Boolean ' Bool to change Change _DocumentModified to desired status
        transStop(halt, docMod, False)
        ' Reports the materials skipped for having no Mark once the note has been written.
        errorLog(rErr, "ZentaDex Information", True, False, 0, Nothing, Nothing)
    End Sub
End Class
