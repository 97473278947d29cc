' Two Revit external commands: one reports the coordinates of a picked point, and one deletes
' unused items in repeated purge passes. The point command first asks Utils for the viewports that
' show the active view on sheets. If there are any, it measures the last viewport's outline on the
' sheet and the first view's outline. Otherwise it lets the user pick a point and, optionally, a
' link instance, then shows and copies the result. The purge command sets shared state and checks
' the license before purging, then calls Utils.transStop.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.Exceptions
Imports rtf = System.Windows.Documents


<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class pickapointclass : Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Dim vL As List(Of Viewport) = Nothing
        ' vL is filled by reference inside getAllViewsOnSheets, so it can be read below only when
        ' the returned collection is not empty.
        If Utils.getAllViewsOnSheets(mdoc.Document, vL, Utils.setActiveView(mdoc.Document, mdoc)).Count > 0 Then
            Dim sheetSortFirst As New pageSorterClass With {.viewPort = vL.First}
            Dim sheetSortLast As New pageSorterClass With {.viewPort = vL.Last}
            Dim vp2 = sheetSortLast.viewPort
            Dim bb1 = vp2.get_BoundingBox(Nothing)
            Dim bb2 = vp2.get_BoundingBox(sheetSortFirst.sheetView)
            Dim ob = vp2.GetBoxOutline
            Dim szSheetView = ob.MaximumPoint.Subtract(ob.MinimumPoint)
            Dim bbUV = sheetSortFirst.modelView.Outline
            Dim szModelView = bbUV.Max.Subtract(bbUV.Min)
        Else
            ' This branch runs only when the active view is not placed on any sheet.
            Dim firstPoint = Utils.pickapoint("Pick first point")
            Dim rtext As String = "Point: " & Utils.strXYZ(firstPoint, False, ",", True)
            Dim targetElem = Utils.pickAnElement("Pick link instance", Nothing)
            If targetElem IsNot Nothing Then
                Dim targetLinkInstance = TryCast(targetElem, RevitLinkInstance)
                ' Any picked element that is not a RevitLinkInstance adds nothing to the text, so
                ' the plain point is still reported.
                If targetLinkInstance IsNot Nothing Then
                    Dim tf = targetLinkInstance.GetTransform()
                    ' The picked point is mapped through the link instance's transform and
                    ' appended on a new line.
                    rtext &= vbNewLine & "Linked Point: " & Utils.strXYZ(tf.OfPoint(firstPoint), False, ",", True)
                End If
            End If
            ' The same text goes to the clipboard and to the message box.
            Windows.Forms.Clipboard.SetText(rtext)
            MsgBox(rtext)
            Utils.myDocInit(commandData)
            timedLicenseCheck.regularCheckLicense()
        End If




    End Function

End Class

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class autopurge : Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Private Shared uiapp As UIApplication
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        uiapp = commandData.Application
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim t1 As Boolean = False
        Dim cnt As Integer = 0
        Dim log = ""
        ' t1 is False, so purgeAll shows its count message.
        Dim cnt1 = purgeAll(doc, t1, cnt, log)
        Dim noCheck1 As Boolean = True
        Dim onlySubTrans As Boolean = False
        Dim refFailed As Boolean = False
        Utils.transStop(noCheck1, onlySubTrans, refFailed)
    End Function
    ''' <summary>
    ''' fullcnt and fullLog are passed by reference and only added to, so the caller's starting
    ''' values are kept and extended.
    ''' </summary>
    Shared Function purgeAll(doc As Document, Optional silent As Boolean = False, Optional ByRef fullcnt As Integer = 0, Optional ByRef fullLog As String = "") As Integer
        Dim cnt1 = 0
        Dim cntLoop As Integer = 0
        Do
            Dim cnt As Integer = 0
            Dim tLog As String = ""
            ' cnt2 is the pass's return value; cnt is a separate count that Utils.purgeall fills
            ' by reference.
            Dim cnt2 = Utils.purgeall(doc, True, cnt, tLog)
            ' Passes repeat until one returns zero, which catches items that become removable only
            ' after an earlier pass.
            If cnt2 = 0 Then Exit Do
            cnt1 += cnt2
            fullcnt += cnt
            fullLog = fullLog & tLog
            cntLoop += 1
            ' cntLoop reaches 11 after the eleventh non-zero pass, so at most 11 passes run even
            ' if every pass keeps deleting.
            If cntLoop > 10 Then Exit Do
        Loop
        If silent = False Then
            MsgBox("Deleted " & cnt1 & " items.")

        End If
        Return cnt1
    End Function

End Class
