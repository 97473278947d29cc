' A Revit wall-parameter dialog that saves and restores its control values in two stores: settings
' under the "firewall" group through getSetStrVar, and a shared text parameter on the project
' information element. The constructor calls setvars(False) to load values and fill comboPar with
' wall parameter names. Closing calls setvars(True) to write them back. Toggling rbInstance
' refills comboPar with the matching parameter list.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Public Class firewallForm
    ''' <summary>
    ''' These initializers run before InitializeComponent, so the constructor overwrites w and h
    ''' after setvars has restored the stored size.
    ''' </summary>
    Dim w As Integer = Me.Width
    Dim h As Integer = Me.Height
    Dim dgW As Integer
    Dim dgH As Integer
    Dim gb4w As Integer
    Dim gb4h As Integer
    Dim xpos As Integer
    Dim x As Integer = Me.Location.X
    Dim y As Integer = Me.Location.Y

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
        w = Me.Width
        h = Me.Height
    End Sub
    Public Sub setvars(ByVal mode As Boolean)
        Dim fNam As String = "FireWallTape_ZentaDex"
        'This routine is more consistent with the other routines but is much harder to read or figure out what is happening
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly)
        ' The current position goes into x and y first so that saving writes it; loading replaces
        ' them with the stored values (default 150), which are applied below and again on Shown.
        x = Me.Location.X : y = Me.Location.Y
        getSetStrVar("firewall", x, "Xpos", mode, "150")
        getSetStrVar("firewall", y, "Ypos", mode, "150")
        getSetStrVar("firewall", cbMulti.Checked, "Multi", mode, False)
        getSetStrVar("firewall", cbCreate.Checked, "Create", mode, True)
        getSetStrVar("firewall", rbType.Checked, "Type", mode, True)
        getSetStrVar("firewall", rbInstance.Checked, "instance", mode, False)
        getSetStrVar("firewall", comboPar.Text, "par", mode, "Fire Rating")
        ' The handler is attached only after rbInstance is restored, so restoring it does not
        ' trigger a refill.
        AddHandler rbInstance.CheckedChanged, AddressOf rbInstance_CheckedChanged
        If Not mode Then
            Me.Location = New System.Drawing.Point(x, y)
            If Not mode Then
                ' The names listed are type or instance parameters depending on the restored
                ' rbInstance state, joined with ":".
                Dim sa1 As String() = tableParVals(New List(Of Category) From {Utils.getCat("Walls", "", Nothing, BuiltInCategory.INVALID)}, True, rbInstance.Checked, False, Nothing, True, Nothing, False, False, ":")
                For jj As Integer = 0 To sa1.GetUpperBound(0)
                    Me.comboPar.Items.Add(sa1(jj))
                Next
            End If
        End If
        Dim tState As Boolean = True
        Dim tPar As String

        ' Values are saved or loaded only when the shared text parameter fNam exists or can be
        ' created.
        If Utils.chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(fNam, False, SpecTypeId.String.Text, True, MYactiveDoc.doc, True, True, Nothing, tPar, tState) Then
            If mode Then
                ' If a transaction is already open, the parameter is written directly; otherwise
                ' Revit needs this method to open its own.
                If MYactiveDoc.doc.IsModifiable Then
                    Utils.GetSetParVal(Utils.GetProjectInfoElem(), fNam, formControls.getControlValues(Me.Controls), False)
                Else
                    Using t As New Transaction(MYactiveDoc.doc, "SavePars")
                        t.Start()
                        Utils.GetSetParVal(Utils.GetProjectInfoElem(), fNam, formControls.getControlValues(Me.Controls), False)
                        t.Commit()
                    End Using
                End If
            Else
                ' Values read from the project parameter ("NotSet" if absent) are applied last, so
                ' they take priority over the getSetStrVar values.
                formControls.getControlValues(Me.Controls, Utils.GetSetParVal(Utils.GetProjectInfoElem(), fNam, "NotSet"), True)
            End If
        End If

    End Sub

    Private Sub firewallForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub copyLegendForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Dim dw As Integer = Me.Width
        Dim dh As Integer = Me.Height
        Dim xpos As Integer = dw - w
        Dim ypos As Integer = dh - h
    End Sub

    Private Sub firewallForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Location = New System.Drawing.Point(x, y)
    End Sub

    Private Sub rbInstance_CheckedChanged(sender As Object, e As EventArgs)
        Dim elems As List(Of Element) = Nothing
        Dim parName As String = Nothing
        Dim sa1 As String() = tableParVals(New List(Of Category) From {Utils.getCat("Walls", "", Nothing, BuiltInCategory.INVALID)}, True, rbInstance.Checked, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, elems, parName, False, False, False, False)
        ' Clearing first stops names from the other parameter mode from staying in the list.
        comboPar.Items.Clear()
        For jj As Integer = 0 To sa1.GetUpperBound(0)
            Me.comboPar.Items.Add(sa1(jj))
        Next
    End Sub
End Class
