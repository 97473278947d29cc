Public Class parPickerForm
    Dim vals As IList(Of par)


    Public Sub New(tmp As IList(Of par))

        ' Must be set before DataSource below, which raises comboGroup TextChanged and reads vals.
        vals = tmp
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim groups As New List(Of String)
        For Each p As par In vals
            ' Each group is listed once, however many pars share it.
            If Not groups.Contains(p.Group) Then
                groups.Add(p.Group)

            End If
        Next

        comboGroup.DataSource = groups
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        'uses local vals
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

    Private Sub comboGroup_TextChanged(sender As Object, e As EventArgs) Handles comboGroup.TextChanged
        Dim g As String = comboGroup.Text
        Dim pars As New List(Of String)
        ' Cleared first so names from the previous group never linger.
        comboPar.Items.Clear()

        For Each p As par In vals
            If g.Equals(p.Group) Then
                comboPar.Items.Add(p.Name)
            End If
        Next
        If comboPar.Items.Count > 0 Then
            ' Setting Text raises comboPar TextChanged, which fills tbParType; an empty group
            ' leaves tbParType unchanged.
            comboPar.Text = CStr(comboPar.Items.Item(0))
        End If

    End Sub

    Private Sub comboPar_TextChanged(sender As Object, e As EventArgs) Handles comboPar.TextChanged
        Dim p As String = comboPar.Text

        For Each pp As par In vals
            ' Matches on name and the chosen group, so a par with this name in another
            ' group is passed over.
            If p.Equals(pp.Name) AndAlso comboGroup.Text.Equals(pp.Group) Then
                tbParType.Text = pp.Type
                Exit For
            End If
        Next
    End Sub
End Class
