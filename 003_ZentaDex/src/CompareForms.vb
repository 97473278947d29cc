Friend Class comboBoxComparer
    Implements IComparer(Of System.Windows.Forms.ComboBox)

    Public Function Compare(x As ComboBox, y As ComboBox) As Integer _
            Implements IComparer(Of ComboBox).Compare
        If x Is Nothing Or y Is Nothing Then
            Compare = 0
        Else
            ' The Boolean converts to -1 when x sits at or left of y, otherwise 0.
            Compare = x.Location.X <= y.Location.X
        End If
    End Function

End Class

Friend Class myLinkedFilterComparer
    Implements IComparer(Of myLinkedFilter)

    Public Function Compare(x As myLinkedFilter, y As myLinkedFilter) As Integer _
        Implements IComparer(Of myLinkedFilter).Compare
        ' Gives -1 when x's column displays earlier, otherwise 0.
        Return x.col.DisplayIndex < y.col.DisplayIndex
    End Function

End Class
