' A Windows Forms dialog that collects the options for area crops: an offset, whether to open
' views, six area category checkboxes, a plan and an area plan view type, and a name template.
' setvars loads every option into the controls when the form is built (mode False) and writes them
' back when OK is clicked (mode True), all under the "areaCrop" group. The name button samples one
' area, lets NameFormatForm pick a naming row, copies that row's prefix, parameter and suffix
' columns into par and suf, and bldName joins them into the template text box.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB

Public Class areaCropsForm
#Region "Public Properties"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Runs after InitializeComponent because it writes the stored values into controls that
        ' must already exist.
        setvars(False)
    End Sub
    Dim varGrp As String = "areaCrop"


    Dim templatefile As String = "areaCrop.xlsx"
    ''' <summary>
    ''' Slots 1 to 6 hold parameter names and their matching suffixes, and slot 0 is left unused;
    ''' each par(x)/suf(x) pair becomes one "&lt;par&gt;suf" segment in bldName.
    ''' </summary>
    Dim par(6) As String
    Dim suf(6) As String
    Dim printNameTemplate As String = ""
    Dim namPrefix As String = ""

    Public myFileNamePreview As String

    Private preview As String

    Public Const strActiveView As String = "<Active View>"
    Public Const strSelectAreaPlan As String = "<Select>"

#End Region

#Region " Subs "

    Private Sub setvars(mode As Boolean)
        With Me
            ' The same call restores the form size on load and saves it on OK, depending on mode.
            getsetForm(CType(Me, Form), mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)


            getSetStrVar(varGrp, .tbOffset.Text, "Offset", mode, 1, True, Nothing)
            getSetStrVar(varGrp, .cbOpenViews.Checked, "OpenViews", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .tbNameTemplate.Text, "NameTemplate", mode, "<Number>-<Name>-<Area Type>", False, Nothing)

            getSetStrVar(varGrp, printNameTemplate, "comboDrop", mode, "Area", False, Nothing)
            getSetStrVar(varGrp, .cbCommon.Checked, "Common", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .cbOffice.Checked, "Office", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .cbExterior.Checked, "Exterior", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .cbFloor.Checked, "Floor", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .cbVertical.Checked, "Vert", mode, "True", False, Nothing)
            getSetStrVar(varGrp, .cbStore.Checked, "Store", mode, "True", False, Nothing)

            getSetStrVar(varGrp, templatefile, "NamingFile", mode, Command.arData & "areaCrop.xlsx", False, Nothing)

            ' The list is filled only while it is empty, so a second call to setvars keeps the
            ' existing items before the stored selection is applied.
            If .lbPlanTemplate.Items.Count = 0 Then
                For Each vft In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                    .lbPlanTemplate.Items.Add("Floor Plan: " & vft.Name)
                Next
                For Each vft In getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
                    .lbPlanTemplate.Items.Add("Ceiling Plan: " & vft.Name)
                Next
                ' Inserted after the view types so the active view entry sits at index 0.
                .lbPlanTemplate.Items.Insert(0, strActiveView)
            End If
            getSetStrVar(varGrp, .lbPlanTemplate.Text, "lbPlan", mode, strActiveView, False, .lbPlanTemplate)

            If .lbAreaTemplate.Items.Count = 0 Then
                For Each vft In getviewfamilytypes(ViewFamily.AreaPlan, Nothing, Nothing, True)
                    .lbAreaTemplate.Items.Add("Area Plan: " & vft.Name)
                Next
                .lbAreaTemplate.Items.Insert(0, strSelectAreaPlan)
            End If
            getSetStrVar(varGrp, .lbAreaTemplate.Text, "lbArea", mode, strSelectAreaPlan, False, .lbAreaTemplate)

        End With

    End Sub


    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        setvars(True)
    End Sub
    Private Sub cmdNameStr_Click(sender As Object, e As EventArgs) Handles cmdNameStr.Click
        Dim anArea As Element = getAnArea()
        If anArea Is Nothing Then Exit Sub

        Dim areaPars As String = CStr(ListPars(anArea.Parameters, "", False, True, False, Nothing, ",", False, vbCrLf, False, Nothing, False))
        ' "None" is placed first so the naming form can offer an empty choice, and quotes are
        ' removed so they don't end up inside the comma-split names.
        areaPars = "None," & areaPars.Replace("""", "")
        Dim parArray As String() = stringToSingleArray(areaPars, ",")

        Dim sForm As New NameFormatForm(varGrp, templatefile, parArray, anArea, Nothing, "")
        If DialogResult.OK = sForm.ShowDialog Then
            Dim ar(,) As String = NameFormatForm.p
            Dim index = sForm.arrayIndex
            ' Each row holds the template name in column 0, the prefix in column 1, then
            ' parameter/suffix pairs; columns 2 and 3 go to slot 1, columns 4 and 5 to slot 2, and
            ' so on.
            namPrefix = ar(index, 1)
            Dim x As Integer = 1
            ' An index past slot 6, or an odd final column, ends the copy through the empty Catch
            ' and keeps the slots already filled.
            Try
                For i = 2 To ar.GetUpperBound(1) Step 2
                    par(x) = ar(index, i)
                    suf(x) = ar(index, i + 1)
                    x += 1
                Next
            Catch ex As Exception
            End Try
            printNameTemplate = ar(index, 0)
            templatefile = NameFormatForm.controlFile
            ' The chosen template name is stored at once, before OK is pressed.
            getSetStrVar(varGrp, printNameTemplate, "comboDrop", True, "", False, Nothing)
            bldName()
        End If
        sForm.Dispose()

    End Sub

    Private Function getAnArea() As Element
        ' Only the first area found is used, as a sample whose parameters fill the naming list;
        ' Nothing is returned when there are no areas.
        Dim areas As List(Of Element) = areaCrops.getAreas(MYactiveDoc.doc, Nothing, True, True, True, True, True, True)

        If areas IsNot Nothing Then
            getAnArea = areas.FirstOrDefault
        Else
            getAnArea = Nothing
        End If
    End Function
    ''' <summary>
    ''' Reads the stored "Pars" string, splits it into rows on the brace marks, limits the stored
    ''' index to the last row, and joins that row's non-blank cells; it returns "" when nothing is
    ''' stored.
    ''' </summary>
    Private Function getNameTemplatefromReg(ByVal varGrpName As String, Optional ByRef arr(,) As String = Nothing, Optional ByRef nameSet As String = Nothing) As String
        Dim Pars As String
        Dim getMode As Boolean = False
        Dim index As Integer = 0
        getSetStrVar(varGrpName, Pars, "Pars", getMode, "", False, Nothing)
        getSetStrVar(varGrpName, nameSet, "comboDrop", getMode, "", False, Nothing)
        If String.IsNullOrWhiteSpace(Pars) Then
            getNameTemplatefromReg = ""
        Else
            getSetStrVar(varGrpName, index, "Index", getMode, "0", False, Nothing)
            arr = stringToArray(Pars, False, "}", "{", -1, -1)
            Dim tString As String = ""
            If index > arr.GetUpperBound(0) Then
                index = arr.GetUpperBound(0)
            End If
            Try
                For i = 0 To arr.GetUpperBound(1)
                    If Not String.IsNullOrWhiteSpace(arr(index, i)) Then
                        tString += arr(index, i)
                    End If
                Next
            Catch ex As Exception
                Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
            End Try
            getNameTemplatefromReg = tString
        End If
    End Function

    Private Function bldName()
        ' Mode False reads the stored template name back into printNameTemplate.
        getSetStrVar(varGrp, printNameTemplate, "comboDrop", False, "", False, Nothing)

        Dim temp As String = namPrefix
        Dim x As Integer = 1
        ' Stops at the first "None" or blank parameter. With prefix "A-", par(1)="Number",
        ' suf(1)="-", par(2)="Name", an empty suf(2) and par(3)="None", the result is
        ' "A-<Number>-<Name>".
        Do While Not (par(x) = "None" Or String.IsNullOrWhiteSpace(par(x)))
            temp = temp & "<" & par(x) & ">" & suf(x)
            x += 1
            ' This limit keeps x inside the 1 to 6 slots when every parameter is filled.
            If x > 6 Then
                Exit Do
            End If
        Loop

        myFileNamePreview = temp
        preview = temp
        ' Setting the text box means the built template is saved under "NameTemplate" when OK runs
        ' setvars(True).
        tbNameTemplate.Text = temp
        Return temp
    End Function

#End Region

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub lbPlanTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) _
    Handles lbPlanTemplate.SelectedIndexChanged

    End Sub
End Class
