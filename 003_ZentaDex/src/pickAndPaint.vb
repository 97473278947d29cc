' A Revit external command that lets the user pick a face with a single material and then paint
' that material onto other picked faces, repeating until selection ends. Execute stores the
' application objects in shared fields, resets the active document, runs a license check, runs the
' picking loops, then calls transStop. The outer loop picks a source face and, when that face
' comes from another document, copies its material into the active one. The inner loop then paints
' each picked target face, each in its own transaction.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class pickAndPaint
    Implements IExternalCommand
    ''' <summary>
    ''' Execute sets these shared fields on every run, and RunMain reads uiapp from them, so RunMain
    ''' relies on Execute having run first.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application = Nothing
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        uiapp = commandData.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData) 'Reset current active doc
        timedLicenseCheck.regularCheckLicense()
        RunMain()

        ' This runs once, after the picking loops end, and the command reports success whatever
        ' happened inside them.
        Utils.transStop(True, False, False)

        Return Result.Succeeded
    End Function

    Sub RunMain()
        Dim doneFind As Boolean
        Dim sourceElem As Element
        Dim targetElem As Element
        Dim sourcePointOnFace As XYZ
        Dim sourceRef As Reference
        Dim targetRef As Reference
        Dim targetPointOnFace As XYZ
        Dim targetFace As Face
        Dim materialElem As Material
        Dim targetInserts As Boolean
        Dim targetDoc As Document = Nothing
        Dim targetDoc2 As Document

        ' Each pass starts a fresh source pick, and the only way out of this loop is the Exit Do
        ' below.
        Do
            doneFind = False
            sourceElem = Nothing
            sourcePointOnFace = Nothing

            Dim sourceMats As New List(Of Material)
            Dim sourceFace As Face = selectNestedFace.SelectFace(uiapp, sourcePointOnFace, sourceRef, sourceElem, targetDoc, doneFind, Nothing, "Select the source material face", sourceMats, Nothing, Nothing, Nothing)
            ' If no face comes back but doneFind is set, the source pick starts again; with
            ' doneFind False the command ends.
            If sourceFace Is Nothing Then
                If doneFind Then
                    Continue Do
                Else
                    Exit Do
                End If
            End If


            ' Only a face that yields exactly one material is accepted, so a face with two
            ' regions, giving two entries, is rejected.
            If sourceMats.Count <> 1 Then
                MsgBox("Unable to use multi region faces for Pick & Paint.")
                Continue Do
            End If

            materialElem = sourceMats.First

            'Copy material to current doc if necessary
            If Not targetDoc.Equals(MYactiveDoc.doc) Then
                ' A Notfound result, or any result cast from 4 through 6, drops this source and
                ' goes back to a new source pick.
                Select Case materialUtils.copyMatintoCurrentDoc(sourceMats.First, materialElem, True, False)
                    Case materialUtils.materialCopyResult.Notfound
                        Continue Do
                    Case CType(4, materialUtils.materialCopyResult) To CType(6, materialUtils.materialCopyResult)
                        Continue Do
                End Select
            End If


            targetElem = Nothing
            targetPointOnFace = Nothing
            targetInserts = False
            Dim targetMats As New List(Of Material)


            ' Targets keep being picked with the same source material. A selection exception goes
            ' back to a new source pick, and no face ends this inner loop, which also returns to
            ' the source pick.
            While True
                Try
                    targetFace = selectNestedFace.SelectFace(uiapp, targetPointOnFace, targetRef, targetElem, targetDoc2, targetInserts, New ignoreInsertsFilter, "Select the face to apply " & materialElem.Name.myWrap("""", False, False) & " material to.", targetMats, Nothing, Nothing, Nothing)
                Catch ex As Exception
                    Continue Do
                End Try
                If targetFace Is Nothing Then
                    Exit While
                Else
                    ' Because each paint has its own transaction, earlier paints remain if a later
                    ' one fails, and a failed paint still reaches transStop.
                    Utils.transStart("ZentaDex", False)
                    Try
                        MYactiveDoc.doc.Paint(targetElem.Id, targetFace, materialElem.Id)
                    Catch ex As Exception
                        MsgBox("Unable to paint this surface")
                    End Try
                    Utils.transStop(False, False, False)
                End If
            End While
        Loop
    End Sub


End Class
