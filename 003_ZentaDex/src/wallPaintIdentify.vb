' Reports the materials on wall faces that the user picks, one face per pass, until the user stops
' selecting. Execute stores the Revit application and active document in shared fields, runs setup
' and a licence check, then hands control to RunMain. RunMain loops: each pass gets a face plus
' its materials from selectNestedFace.SelectFace and shows them in a message box. Faces picked in
' a document other than the active one also get each material checked against the active
' document's material of the same name.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class wallPaintIdentify
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication
    ''' <summary>
    ''' Comma-separated parameter names, read with "," as the delimiter to build each material's
    ''' line in the report.
    ''' </summary>
    Public Shared matPar As String = "Name,Mark"
    ''' <summary>
    ''' The shared fields must be set before RunMain runs, because RunMain passes uiapp to the face
    ''' selection. transStop runs only after the selection loop exits.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        uiapp = commandData.Application
        myDocInit(commandData)
        regularCheckLicense()
        RunMain()
        transStop(True, False, False)

    End Function
    Public Sub RunMain()
        ' A Nothing result with linkedFace False ends the loop. A Nothing result with linkedFace
        ' True just asks for another face.
        Do
            Dim a_el As Element = Nothing
            Dim aXYZ As XYZ = Nothing
            Dim ref_face As Reference
            Dim LinkDoc As Document
            Dim linkedFace As Boolean = False
            Dim matList As List(Of Material) = New List(Of Material)
            Dim badFace As Boolean = False

            Dim faceName As String
            Dim faces As List(Of Face), all_mats As List(Of Material)

            If selectNestedFace.SelectFace(uiapp, aXYZ, ref_face, a_el, LinkDoc, linkedFace, New WallFaceSelectionFilter(False), "Please select a face", matList, faceName, faces, all_mats) Is Nothing Then
                If linkedFace = False Then
                    Exit Do
                End If
            Else
                ' badFace marks a face whose document is not the active one, such as a linked
                ' file.
                If Not LinkDoc.Equals(MYactiveDoc.doc) Then
                    badFace = True
                End If
                If matList.Count > 0 Then
                    Dim msg = ""
                    For Each amat In matList
                        msg = msg & vbTab & getMatParameter(amat, matPar, ",") & vbCrLf
                        ' Removing each picked material from all_mats leaves only materials from
                        ' other regions of the face for the second list.
                        all_mats = ExtensionsModule.myRemoveMaterial(all_mats, amat)
                        If badFace Then
                            ' The active-document material with the same name is also removed from
                            ' all_mats, so it is not listed as another region.
                            Dim localmat = getMatbyName(amat.Name, MYactiveDoc.doc)
                            all_mats = ExtensionsModule.myRemoveMaterial(all_mats, localmat)
                            Dim propStr = ""
                            If Not compareMaterials(amat, localmat, propStr) Then
                                reconcileLinkedMaterial(amat, localmat, "Material is in a linked Document." & vbCrLf & propStr & vbCrLf, Nothing, False)
                            End If
                        End If
                    Next
                    ' all_mats may come back as Nothing, so it is checked before Count.
                    If all_mats IsNot Nothing Then
                        If all_mats.Count > 0 Then
                            msg = msg & vbCrLf & "Materials used on other regions of primary face:" & vbCrLf
                            For Each amat In all_mats
                                msg = msg & vbTab & "Associated Material: " & getMatParameter(amat, matPar, ",") & vbCrLf
                            Next
                        End If
                    End If
                    ' The header depends only on how many materials the picked face has, not on
                    ' how many other-region materials follow.
                    If matList.Count > 1 Then
                        MsgBox("Face has multiple materials:" & vbCrLf & msg)
                    Else
                        MsgBox("Material is:" & vbCrLf & msg)
                    End If
                Else
                    MsgBox("Unable to get the material for this item.")
                End If
            End If
        Loop
    End Sub
End Class
