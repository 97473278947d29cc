Friend Class comboBoxComparer
    Implements IComparer(Of System.Windows.Forms.ComboBox)

    Public Function Compare(x As ComboBox, y As ComboBox) As Integer _
            Implements IComparer(Of ComboBox).Compare
        If x Is Nothing Or y Is Nothing Then
            Compare = 0
        Else
            ' Gives a negative value when x sits left of y, zero when level, positive otherwise.
            Compare = x.Location.X.CompareTo(y.Location.X)
        End If
    End Function

End Class

Friend Class myLinkedFilterComparer
    Implements IComparer(Of myLinkedFilter)

    Public Function Compare(x As myLinkedFilter, y As myLinkedFilter) As Integer _
        Implements IComparer(Of myLinkedFilter).Compare
        ' Gives a negative value when x's column displays earlier, zero when equal, positive otherwise.
        Return x.col.DisplayIndex.CompareTo(y.col.DisplayIndex)
    End Function

End Class
