' Holds the settings of one field in a Revit ViewSchedule, with no logic of its own: the parameter
' name and a replacement name, an index, the ScheduleField with its format, style, heading,
' display and width settings, and any filter or sort/group entry that uses the field.
Imports Autodesk.Revit.DB

Public Class mySchedFix

    Public Property View As ViewSchedule

    Public Property ParName As String

    Public Property NewParName As String

    Public Property ParIndex As Integer

    Public Property SchedField As ScheduleField

    Public Property SchedFieldType As ScheduleFieldType

    Public Property FormatOptions As FormatOptions

    Public Property TableCellStyle As TableCellStyle

    Public Property ColumnHeading As String

    Public Property DisplayType As ScheduleFieldDisplayType

    Public Property GridColumnWidth As Double

    Public Property HeadingOrientation As ScheduleHeadingOrientation

    Public Property HorizontalAlignment As ScheduleHorizontalAlignment

    Public Property IsHidden As Boolean

    Public Property PercentageBy As ScheduleFieldId

    Public Property PercentageOf As ScheduleFieldId

    Public Property SheetColumnWidth As Double

    Public Property TotalbyAssemblyType As Boolean

    ''' <summary>
    ''' The two flags start False and the two string lists start empty, so a new instance reads as a
    ''' field used by no filter and no sort until a caller fills them in.
    ''' </summary>
    Public Property isUsedasFilter As Boolean = False
    Public Property FilterString As New List(Of String)
    Public Property ScheduleFilter As ScheduleFilter

    Public Property isUsedforSorting As Boolean = False
    Public Property SortingString As New List(Of String)
    Public Property ScheduleSortGroupField As ScheduleSortGroupField

End Class
