' Orders Revit categories alphabetically ignoring case, comparing the strings that
' myCategoryName("\") returns for each; usable with List.Sort or Array.Sort.
Imports Autodesk.Revit.DB
Class categoryComparer
    Implements System.Collections.Generic.IComparer(Of Autodesk.Revit.DB.Category)

    Function Compare(ByVal x As Category, ByVal y As Category) As Integer Implements System.Collections.Generic.IComparer(Of Autodesk.Revit.DB.Category).Compare

        Return New System.Collections.CaseInsensitiveComparer().Compare(x.myCategoryName("\"), y.myCategoryName("\"))

        'http://stackoverflow.com/questions/1509040/is-there-a-generic-version-of-caseinsensitivecompare
    End Function
End Class
