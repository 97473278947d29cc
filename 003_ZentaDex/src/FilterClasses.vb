' Keeps a combo box's text and item list under a parameter name, and places a combo box just above
' a grid column so it tracks that column as the grid scrolls or resizes, hiding it whenever the
' column cannot be fully matched.
Imports System.Drawing
Imports System.Windows.Forms

Public Class filtItemClass
    Public Property ParameterName As String

    Public Property FilterValue As String
    Public Property Items As New List(Of String)

    Sub New(Parameter As String, cb As ComboBox)
        ParameterName = Parameter
        FilterValue = cb.Text
        ' Copies the items, so later changes to the combo box's list do not affect this snapshot.
        For Each a As String In cb.Items
            Items.Add(a)
        Next
    End Sub
End Class
Public Class myLinkedFilter
    Public Property col As DataGridViewColumn
    Public Property cb As ComboBox

    Public ReadOnly Property dgv As DataGridView
        Get
            If col Is Nothing Then Return Nothing
            Return col.DataGridView
        End Get
    End Property

    Public ReadOnly Property form() As Form
        Get
            Dim parentForm As Form = Nothing
            dgv.myControlParent(parentForm)

            Return parentForm
        End Get
    End Property

    Public Function alignCombo()
        Dim colWidth As Double = col.Width
        Dim index As Integer = col.Index
        Dim shouldShow = col.Visible
        If Not shouldShow Then
            cb.Visible = False
            Return Nothing
        Else
            cb.Visible = True
        End If

        If dgv IsNot Nothing Then
            Dim colrect = dgv.GetColumnDisplayRectangle(index, False)
            Dim locX = colrect.Location.X

            Dim pad = 1
            ' An undisplayed column yields an empty rectangle (X 0, width 0), which both tests
            ' catch, so the combo box hides.
            If locX <= pad Or colrect.Width <> col.Width Then
                cb.Visible = False
                Return Nothing
            End If

            ' Sits 30 pixels above the grid, in the grid's parent coordinates, starting at the
            ' column's left edge.
            Dim loc As New Point(dgv.Location.X + locX, dgv.Location.Y - 30)
            cb.Location = loc
            cb.Visible = True
            ' A 100-pixel column gives a 90-pixel combo box.
            cb.Width = colrect.Width - 10
        End If
        Return Nothing
    End Function

End Class
