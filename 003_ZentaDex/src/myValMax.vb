' Holds one bar's data: its counts, the calcMethod rule that sets its limit, and the IDs of its
' issue elements. It also turns lists of bars into one delimited string and back again. setVals
' derives CriticalValue and the plot total from the calcMethod settings and the counts, and
' SummaryVal, TotalPlotItemsCount, PlotItemsCount and Description call it before they read those
' values. toSaveString writes fields in the same order that toMyValMax reads them, so the two must
' change together. setLocations moves three controls on the "tabBars" page to the row given by
' calcMethod.Index.
Imports System.Drawing
Imports System.Windows.Forms
Imports ElementId = Autodesk.Revit.DB.ElementId

Public Class myValMax
    ''' <summary>
    ''' Field separator inside a section. Each record has three sections split by sepd and ends with
    ''' endD. The parser splits on the first character of each, so all three must stay one character
    ''' long.
    ''' </summary>
    Public Shared sepC As String = "{"
    Public Shared sepd As String = "["
    Public Shared endD As String = "}"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Rows are 35 pixels apart, starting at 14, so Index 2 puts the lbl, pb and cmd controls at Y
    ''' = 14 + 70 = 84 and keeps their X. An Index of -1 or a disabled rule hides all three instead.
    ''' Control names are built from Label, and CalcMethod must be set before this is called.
    ''' </summary>
    Public Sub setLocations(ByRef f As Form)
        Dim thisIndex As Integer = CalcMethod.Index
        If thisIndex = -1 OrElse CalcMethod.isDisabled Then
            With CType(formControls.getControl("tabBars", f), TabPage)
                formControls.getControl(labelControl, .Controls).Visible = False
                formControls.getControl(pbControl, .Controls).Visible = False
                formControls.getControl(cmdControl, .Controls).Visible = False
            End With
        Else
            Dim j As Integer = 14 + ((35 * thisIndex))
            With CType(formControls.getControl("tabBars", f), TabPage)
                With formControls.getControl(labelControl, .Controls)
                    .Location = New Point(.Location.X, j)
                End With
                With formControls.getControl(pbControl, .Controls)
                    .Location = New Point(.Location.X, j)
                End With
                With formControls.getControl(cmdControl, .Controls)
                    .Location = New Point(.Location.X, j)
                End With
            End With
        End If
    End Sub
    ''' <summary>
    ''' Record layout: the summary fields joined by "{", then "[", then ten calcMethod fields ending
    ''' with Index, then "[", then the issue IDs joined by "{", then "}". For example, a bar with
    ''' Index 3 and two issue IDs ends in "{3[101{102}".
    ''' </summary>
    Public ReadOnly Property toSaveString As String
        Get
            With Me
                Dim saveString As String = .Label & sepC & _
                    .CriticalValue & sepC & _
                    .Description & sepC & _
                    .ExportFolder & sepC & _
                    .IssueItemsCount & sepC & _
                    .Tooltip & sepC & _
                    .TotalCategoryItemsCount & sepC & _
                    .ExtendedSummaryForSave & sepd

                ' The setter removes "fast" from Group, so it is written back here when Fast is set.
                With .CalcMethod
                    Dim calcsave As String = If(.Fast, .Group & "Fast", .Group) & sepC & .BarMinMaxVal & sepC & .CalcPercentMaximum & sepC & _
                    .CalcSet & sepC & .CalcValue & sepC & .Comment & sepC & .FileSize & sepC & _
                    .LibraryFolder & sepC & .FamilyExcluderRule & sepC & .Index

                    saveString &= calcsave & sepd
                End With
                'issue items
                Dim issuestxt As String = ""
                For Each eid As ElementId In .issueIDs
                    issuestxt &= eid.IntegerValue & sepC
                Next
                ' trimEnd is called with sepC on the joined IDs before endD closes the record.
                ' toMyValMax skips empty entries, so a trailing separator never yields an ID.
                issuestxt = trimEnd(issuestxt, sepC) & endD

                Return saveString & issuestxt
            End With
        End Get
    End Property
    ''' <summary>
    ''' Records are joined with no extra separator because each one already ends in "}". Nothing or
    ''' an empty list gives an empty string, which toMyValMaxList reads back as an empty list.
    ''' </summary>
    Public Function listToString(ByVal mvl As List(Of myValMax)) As String
        If mvl Is Nothing OrElse mvl.Count = 0 Then
            Return ""
        End If
        Dim output As String = ""
        For Each bar As myValMax In mvl
            Dim s As String = bar.toSaveString
            output &= s
        Next
        Return output
    End Function
    Public Function toMyValMaxList(ByVal savedString As String) As List(Of myValMax)
        Dim ans As New List(Of myValMax)
        ' Splitting on "}" leaves an empty piece after the last record. toMyValMax returns Nothing
        ' for that piece, and it is skipped. This only works because the extended summary is
        ' stored with its braces escaped.
        Dim sparams() As String = savedString.Split(CChar(endD))
        For j As Integer = 0 To sparams.GetUpperBound(0)
            Dim mp As myValMax = toMyValMax(sparams(j))

            If mp IsNot Nothing Then ans.Add(mp)
        Next
        Return ans
    End Function
    ''' <summary>
    ''' Expects at least three "["-separated sections, seven summary fields and ten calc fields.
    ''' CInt and CDbl throw on non-numeric text, so one bad record stops the whole list from
    ''' loading.
    ''' </summary>
    Public Function toMyValMax(ByVal savedString As String) As myValMax
        If String.IsNullOrWhiteSpace(savedString) Then Return Nothing

        Dim sparams() As String = savedString.Split(CChar(sepd))
        Dim split As String() = sparams(0).Split(CChar(sepC))
        ' The CriticalValue loaded here is replaced the next time setVals runs, for example from
        ' SummaryVal or Description.
        Dim mNewBar As New myValMax With {.Label = split(0),
                                          .CriticalValue = CInt(split(1)),
                                          .Description = split(2),
                                          .ExportFolder = split(3),
                                          .IssueItemsCount = CInt(split(4)),
                                          .Tooltip = split(5),
                                          .TotalCategoryItemsCount = CInt(split(6))}
        'extended summary
        If split.GetUpperBound(0) >= 7 AndAlso split(7) IsNot Nothing Then
            ' The eighth summary field is optional, so records without an extended summary still
            ' load.
            mNewBar.ExtendedSummary = mNewBar.ExtendedSummaryLoad(split(7))
        End If
        Dim calc As String() = sparams(1).Split(CChar(sepC))
        ' Group goes through its setter, so a saved "FamiliesFast" becomes Group "Families" with
        ' Fast set to True.
        Dim mCalcMethod As New calcMethod With {.Group = calc(0),
                                          .BarMinMaxVal = CDbl(calc(1)),
                                          .CalcPercentMaximum = calc(2),
                                          .CalcSet = calc(3),
                                          .CalcValue = CDbl(calc(4)),
                                          .Comment = calc(5),
                                          .FileSize = calc(6),
                                          .LibraryFolder = calc(7),
                                          .FamilyExcluderRule = calc(8),
                                          .Index = CInt(calc(9))}
        'issue items
        Dim idstext As String() = sparams(2).Split(CChar(sepC))
        Dim eids As New List(Of ElementId)
        For j As Integer = 0 To idstext.GetUpperBound(0)
            ' Empty entries come from a bar with no issue IDs and are skipped.
            If String.IsNullOrEmpty(idstext(j)) Then Continue For
            Dim eid As New ElementId(CInt(idstext(j)))
            eids.Add(eid)
        Next
        mNewBar.issueIDs = eids
        mNewBar.CalcMethod = mCalcMethod
        Return mNewBar
    End Function
    Public Property ExportFolder As String
    Public Property ExtendedSummary As String
    ''' <summary>
    ''' "|" is doubled first so that the escapes added afterwards for "*", "{" and "}" are not
    ''' escaped again. For example, "a{b}" is saved as "a|(b|)".
    ''' </summary>
    Public ReadOnly Property ExtendedSummaryForSave As String
        Get
            If String.IsNullOrEmpty(ExtendedSummary) Then
                Return ""
            Else
                ' "{" and "}" would break the save format, so they are stored as "|(" and "|)", and "|"
                ' and "*" as "||" and "|*".
                Return ExtendedSummary.Replace("|", "||").Replace("*", "|*").Replace("{", "|(").Replace("}", "|)")
            End If
        End Get
    End Property
    Public Function ExtendedSummaryLoad(ByVal input As String) As String
        If String.IsNullOrEmpty(input) Then
            Return Nothing
        End If
        ' Each "|" marks the character after it. Saves with no "|" stored "{" as "*" and "}" as "**":
        ' there "**" must be replaced before "*". Otherwise each "}" would come back as "{{".
        If input.Contains("|") Then Return System.Text.RegularExpressions.Regex.Replace(input, "\|(.)", Function(m) m.Groups(1).Value.Replace("(", "{").Replace(")", "}"))
        Return input.Replace("**", "}").Replace("*", "{")
    End Function
    ''' <summary>
    ''' Gives "Label{total{issues{BarMinMaxVal{color}" followed by the extended summary, with the
    ''' color taken from the issue-to-critical ratio. setVals runs first so that ratio is current. A
    ''' disabled bar gets Nothing, because the getter then ends without returning a value.
    ''' </summary>
    Public ReadOnly Property SummaryVal As String
        Get
            'returns $Family files{17{3{7{{:blue}...."
            setVals()
            If Not CalcMethod.isDisabled Then
                Return Label & "{" & _
                            TotalCategoryItemsCount & "{" & _
                            IssueItemsCount & "{" & _
                            CalcMethod.BarMinMaxVal & "{" & _
                            Utils.drawingColor2String(BarColor, ":") & "}" & ExtendedSummary
            End If

        End Get
    End Property
    Public Property TotalCategoryItemsCount As Integer
    Private Property lTotalPlotItemsCount As Long
    Public ReadOnly Property TotalPlotItemsCount As Long
        Get
            setVals()
            Return lTotalPlotItemsCount
        End Get
    End Property
    Public ReadOnly Property AllElementsCount As Long
        Get
            Return healthCheck.allElementsCnt
        End Get
    End Property
    ''' <summary>
    ''' Caps the drawn amount at the plot total: 120 issues on a plot total of 100 gives 100.
    ''' </summary>
    Public ReadOnly Property PlotItemsCount As Long
        Get
            setVals()
            Return Math.Min(lTotalPlotItemsCount, CLng(IssueItemsCount))
        End Get
    End Property
    Public ReadOnly Property BarColor As Color
        Get
            ' The ratio is computed in Double, so 30 issues against a CriticalValue of 20 passes
            ' 1.5. This property does not call setVals, so it uses whichever CriticalValue was set
            ' last.
            Return healthCheck.getColorbyFactor(CDbl(IssueItemsCount) / CDbl(CriticalValue))
        End Get
    End Property
    Public Property IssueItemsCount As Integer
    Public Property Label As String
    Private Property lDescription As Object
    ''' <summary>
    ''' The setter stores into lDescription, but the getter rebuilds the text every time from Label,
    ''' the counts and the calcMethod. Only the "Families" bar adds the file size, library folder
    ''' and excluder lines.
    ''' </summary>
    Public Property Description As String
        Get
            setVals()
            If Label = "Families" Then
                Return Label & ": You have " & IssueItemsCount & " issue items" & msgEleCnt & myRepeat(vbCrLf, 2) & CalcMethod.Comment & CalcMethod.getFileSize & CalcMethod.getLibraryFolder & CalcMethod.getFamilyExcluder
            Else
                Return Label & ": You have " & IssueItemsCount & " issue items" & msgEleCnt & myRepeat(vbCrLf, 2) & CalcMethod.Comment
            End If

        End Get
        Set(ByVal value As String)
            lDescription = value
        End Set
    End Property
    Public Property issueIDs As New List(Of ElementId)
    Public Property allIDs As New List(Of ElementId)
    Public ReadOnly Property labelControl As String
        Get
            Return "lbl" & Label
        End Get
    End Property
    Public ReadOnly Property cmdControl As String
        Get
            Return "cmd" & Label
        End Get
    End Property
    Public ReadOnly Property pbControl As String
        Get
            Return "pb" & Label
        End Get
    End Property
    Public Property Tooltip As String
    Public Property CalcMethod As calcMethod
    ''' <summary>
    ''' The all-elements wording wins when CalcSet names both elements and a category. If it names
    ''' neither, no suffix is added.
    ''' </summary>
    Private ReadOnly Property msgEleCnt As String
        Get
            If CalcMethod.usesAllElements Then
                Return " out of a total of " & AllElementsCount.ToString & " elements"
            ElseIf CalcMethod.usesCategory Then
                Return " out of a total interest group of " & CStr(TotalCategoryItemsCount) & " elements"
            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' A bar with no calcMethod counts as enabled. setVals, Description and setLocations still read
    ''' calcMethod members, so one must be assigned first.
    ''' </summary>
    Public ReadOnly Property isDisabled As Boolean
        Get
            If CalcMethod IsNot Nothing AndAlso CalcMethod.isDisabled Then Return True
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The base total is all elements, the category count or BarMinMaxVal, and is never below
    ''' BarMinMaxVal. In percent mode, CalcValue 10 with a category total of 200 and BarMinMaxVal 50
    ''' gives a base of 200, a CriticalValue of 20 and a plot total of 200. Every other mode takes
    ''' CriticalValue straight from CalcValue and the plot total from BarMinMaxVal. The function is
    ''' called for these side effects.
    ''' </summary>
    Public Function setVals()
        If isDisabled Then Return Nothing
        ' This function sets calculated values like CriticalValue, total plot items etc.
        Dim CalcBarTotal As Long
        If CalcMethod.usesAllElements Then
            CalcBarTotal = AllElementsCount
        ElseIf CalcMethod.usesCategory Then
            CalcBarTotal = CLng(TotalCategoryItemsCount)
        ElseIf CalcMethod.usesNone Then
            CalcBarTotal = CLng(CalcMethod.BarMinMaxVal)
        End If
        ' CLng and CInt round half to even, so a BarMinMaxVal of 2.5 gives 2 and a critical value
        ' of 12.5 gives 12.
        CalcBarTotal = CLng(Math.Max(CalcMethod.BarMinMaxVal, CalcBarTotal))

        Dim dCriticalVal As Double = 0
        If CalcMethod.usePercent Then
            dCriticalVal = ((CalcMethod.CalcValue / 100) * CalcBarTotal)
            CriticalValue = CInt(dCriticalVal)
            lTotalPlotItemsCount = CalcBarTotal

        Else 'use maximum
            CriticalValue = CInt(CalcMethod.CalcValue)
            lTotalPlotItemsCount = CLng(CalcMethod.BarMinMaxVal)
        End If
    End Function
    Public Property CriticalValue As Integer
End Class
''' <summary>
''' Holds the settings that decide a bar's limit. The mode strings are matched case-insensitively,
''' by exact value for the percent and maximum flags and by substring for the set flags.
''' </summary>
Public Class calcMethod
    ''' <summary>
    ''' An Index of -1 makes setLocations hide the bar's controls. CalcPercentMaximum and CalcSet
    ''' start as Nothing, and the flags that call ToLower on them need them set first.
    ''' </summary>
    Public Sub New()
        Index = -1
        mfast = False
        LibraryFolder = Nothing
        FamilyExcluderRule = Nothing
        mGroup = ""
    End Sub
    Public Property Index As Integer
    Private mfast As Boolean
    Public ReadOnly Property Fast As Boolean
        Get
            Return mfast
        End Get
    End Property
    ''' <summary>
    ''' Makes isDisabled true and, through CalcSet "None", makes usesNone true. It also zeroes the
    ''' values that setVals would read.
    ''' </summary>
    Public Sub disabled()
        CalcPercentMaximum = "Disabled"
        CalcSet = "None"
        CalcValue = 0.0
        BarMinMaxVal = 0.0
    End Sub
    Public Property LibraryFolder As String
    Public Function getLibraryFolder() As String
        If Not String.IsNullOrWhiteSpace(LibraryFolder) Then
            Return vbCrLf & "Library Folder: " & LibraryFolder
        Else
            Return ""
        End If
    End Function
    Public Property FamilyExcluderRule As String
    Public Function getFamilyExcluder() As String
        If Not String.IsNullOrWhiteSpace(FamilyExcluderRule) Then
            Return vbCrLf & "Family Excluder Rule: " & FamilyExcluderRule
        Else
            Return ""
        End If
    End Function
    Public Property FileSize As String
    Public Function getFileSize() As String
        If Not String.IsNullOrWhiteSpace(FileSize) Then
            Return vbCrLf & "File Size Limit: " & FileSize
        Else
            Return ""
        End If
    End Function
    Private mGroup As String
    Public Property Group As String
        Get
            Return mGroup
        End Get
        Set(ByVal value As String)
            ' "FamiliesFast" sets Fast and stores "Families", and toSaveString appends "Fast"
            ' again when saving. A value without "fast" leaves an earlier True in mfast unchanged.
            If value.ToLower.Contains("fast") Then
                mfast = True
                mGroup = value.myReplaceCaseInsensitive("fast", "")
            Else
                mGroup = value
            End If
        End Set
    End Property
    Public Property CalcPercentMaximum As String
    Public Property CalcSet As String
    Public Property CalcValue As Double
    Public Property BarMinMaxVal As Double
    Public Property Comment As String
    Public ReadOnly Property isDisabled As Boolean
        Get
            Select Case CalcPercentMaximum.ToLower
                Case "disabled" : Return True
                Case Else : Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Only the text "percent", in any case, counts. Anything else, including "Disabled", goes
    ''' through the maximum branch in setVals.
    ''' </summary>
    Public ReadOnly Property usePercent As Boolean
        Get
            Select Case CalcPercentMaximum.ToLower
                Case "percent" : Return True
                Case Else : Return False
            End Select

        End Get
    End Property
    Public ReadOnly Property useMaximum As Boolean
        Get
            Select Case CalcPercentMaximum.ToLower
                Case "maximum" : Return True
                Case Else : Return False
            End Select

        End Get
    End Property
    Public ReadOnly Property usesAllElements As Boolean
        Get
            ' This is a substring match, so both "Elements" and "All Elements" count.
            Return CalcSet.ToLower.Contains("element")
        End Get
    End Property
    Public ReadOnly Property usesCategory As Boolean
        Get
            Return CalcSet.ToLower.Contains("category")
        End Get
    End Property
    Public ReadOnly Property usesNone As Boolean
        Get
            ' True only when CalcSet mentions neither a category nor elements, as with the "None"
            ' set by disabled.
            Return Not CalcSet.ToLower.Contains("category") AndAlso Not CalcSet.ToLower.Contains("element")
        End Get
    End Property
End Class
