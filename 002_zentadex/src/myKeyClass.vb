''' <summary>
''' One keynote entry of KeynoteFinderForm's mList, keyed by its code (Name): its description and
''' group from file 1, and how it compares with file 2. KeyMatched: file 2 has the code too;
''' matched: file 2's first row with the code also has the same description and group.
''' </summary>
Public Class myKeyClass
    Public Name As String
    Public Des1 As String
    Public grp1 As String
    ''' <summary>The file the entry was read from, e.g. "F1".</summary>
    Public Source As String
    Public matched As Boolean
    Public KeyMatched As Boolean
End Class
