''' <summary>
''' One row of a time-tracker log (username-TimeTracker.csv): the columns that 003's timetracker
''' writes (event, event time, project, elapsed seconds, journal change, file path) and the user
''' taken from the file name. TotalTime and FilePaths collect a report row's sums.
''' </summary>
Public Class myProjectTimerClass
    Public Property ID As Integer
    Public Property User As String
    Public Property Description As String
    Public Property RecordTime As Date
    Public Property Project As String
    Public Property RunTime As Long
    Public Property ByteChange As Long
    Public Property FilePath As String
    Public Property TotalTime As Long
    Public Property FilePaths As New List(Of String)

    Public Sub New()
    End Sub

    Public Sub New(ByVal user As String, ByVal project As String, ByVal recordTime As Date)
        Me.User = user
        Me.Project = project
        Me.RecordTime = recordTime
    End Sub
End Class

''' <summary>
''' A profile's sum, held by sizedSortedList.bindListProfileSum; no file reads a member of it.
''' </summary>
Public Class profilSumClass
End Class

''' <summary>
''' Base list of sizedSortedList; remove(String) takes out the entries whose text is value.
''' </summary>
Public Class ListBase(Of T)
    Inherits List(Of T)

    Public Overloads Sub remove(ByVal value As String)
        RemoveAll(Function(x) x.ToString = value)
    End Sub
End Class
