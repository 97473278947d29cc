' Dialog for placing text along a curve. On construction it restores the last-used settings, fills
' one list with the project's text element types, and fills another with the types of the "letter"
' family, offering to load that family from the install folder when the project lacks it. Settings
' pass through setvars under the "TextOnCurve" name: they are read when the form opens and written
' back when it closes. The position held in x and y is applied again once the form is shown.
Imports Autodesk.Revit.DB
Imports System.Windows.Forms

Public Class textOnCurveForm
    ''' <summary>
    ''' w and h hold the form size, and the constructor refreshes them after the stored form
    ''' settings are applied, since getsetForm is called in a resize mode.
    ''' </summary>
    Dim w As Integer = Me.Width
    Dim h As Integer = Me.Height
    Dim x, y As Integer
    Public Sub New()
        x = Me.Location.X
        y = Me.Location.Y
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Reads stored settings before the lists are filled. The size is captured right afterwards
        ' so that w and h reflect any restored size.
        setvars(False)
        w = Me.Width
        h = Me.Height
        ' get the Text styles from the project
        Dim collector3 As New FilteredElementCollector(MYactiveDoc.doc)
        Dim eleFilter3 As New ElementClassFilter(GetType(TextElementType))
        collector3.WherePasses(eleFilter3)
        Dim oTextElementTypes As IList(Of Element) = collector3.ToElements
        Dim oarray = New List(Of Element)
        For Each oTextElementType As Element In oTextElementTypes
            comboTextStyle.Items.Add(oTextElementType.Name)
            oarray.Add(oTextElementType)
        Next
        ' Get the families
        Dim f As Family
        Dim fname As String = "letter"
        f = getFamilybyName(fname, Nothing)
        Dim ff As FamilySymbol = getFamilybyNameandType(fname, fname, False, True)
        ' When no family named letter exists, the user may load it. Declining leaves the letter
        ' type list empty.
        If f Is Nothing Then
            If MsgBoxResult.Yes = MsgBox("Load the default Letter family for Model Text?'", vbYesNo) Then
                ' Loading a family changes the document, so it runs inside the transaction opened
                ' here and closed just after.
                transStart("Load Model Text Family", False)

                If f Is Nothing Then MYactiveDoc.doc.LoadFamily(Command.arInstall & "families\" & fname & ".rfa", f)
                transStop(False, False, False)
                myActivate(getFamilybyNameandType(fname, fname, False, True))
                comboLetterType.Items.Clear()
                For Each fs As ElementId In Symbols(f)
                    Dim fs1 As FamilySymbol = myGetElement(fs, Nothing)
                    comboLetterType.Items.Add(fs1.Name)
                Next
            End If
        Else
            comboLetterType.Items.Clear()
            For Each fs As ElementId In Symbols(f)
                Dim fs1 As FamilySymbol = myGetElement(fs, Nothing)
                ' Each symbol is activated as it is listed, so any type picked from the list is
                ' ready for placement.
                myActivate(fs1)
                comboLetterType.Items.Add(fs1.Name)
            Next
        End If
    End Sub
    ''' <summary>
    ''' With mode False the values are read, and the location and list selections are then applied
    ''' to the form. With mode True, used on closing, the current control values are written back,
    ''' including the location just read into x and y.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        ' get any stored form 
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        x = Me.Location.X
        y = Me.Location.Y
        Dim fname As String = "TextOnCurve"
        fname = "TextOnCurve"
        getsetStrVar(fname, x, "Xpos", mode, "150", False, Nothing)
        fname = "TextOnCurve"
        getsetStrVar(fname, y, "Ypos", mode, "150", False, Nothing)
        getsetStrVar(fname, tbOffset.Text, "Offset", mode, "0", False, Nothing)
        getsetStrVar(fname, tbSetSpace.Text, "Spacing", mode, "0", False, Nothing)
        getsetStrVar(fname, tbText.Text, "Text", mode, "Sample Text", False, Nothing)
        ' The combo texts are copied into locals that the calls below work on. When loading, these
        ' locals are set back onto the combos at the end.
        Dim str As String = comboTextStyle.Text
        getsetStrVar(fname, str, "TextStyle", mode, "Text Style", False, Nothing)
        Dim lstr As String = comboLetterType.Text
        getsetStrVar(fname, lstr, "ModTextStyle", mode, "Letter", False, Nothing)

        getsetIntVar(fname, rbEqual.Checked, "Equal", mode, True)
        getsetIntVar(fname, rbNorm.Checked, "Norm", mode, False)
        getsetIntVar(fname, rbSetSpace.Checked, "SetSpace", mode, False)
        getsetStrVar(fname, tbFactor.Text, "Factor", mode, "1", False, Nothing)
        getsetStrVar(fname, tbModelTextHeight.Text, "Height", mode, "150", False, Nothing)
        getsetStrVar(fname, tbModelTextDepth.Text, "Depth", mode, "15", False, Nothing)
        getsetStrVar(fname, cbModelText.Checked, "ModelText", mode, "0", False, Nothing)
        getsetStrVar(fname, tbElev.Text, "Elevation", mode, "0", False, Nothing)
        getsetStrVar(fname, nsAng.Value, "ModAngle", mode, "0", False, Nothing)
        getsetStrVar(fname, cbIncLinks.Checked, "IncLinks", mode, "1", False, Nothing)

        If Not mode Then
            Me.Location = New System.Drawing.Point(x, y)
            'set letter type according to stick list
            comboTextStyle.Text = str
            comboLetterType.Text = lstr
        End If
    End Sub

    Private Sub firewallForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub copyLegendForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Dim wn As Integer = Me.Width
        Dim hn As Integer = Me.Height
        Dim ww As Integer = wn - w
        Dim hh As Integer = hn - h

    End Sub

    ''' <summary>
    ''' Reapplies the position once the form is displayed, so the x and y from setvars decide where
    ''' it appears.
    ''' </summary>
    Private Sub firewallForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Location = New System.Drawing.Point(x, y)
    End Sub

    ''' <summary>
    ''' Typing a spacing value selects the fixed spacing option.
    ''' </summary>
    Private Sub tbSetSpace_TextChanged(sender As Object, e As EventArgs) Handles tbSetSpace.TextChanged
        rbSetSpace.Checked = True
    End Sub
End Class
