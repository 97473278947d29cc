' Provides the external command that opens the keyboard-shortcuts form. It also defines a record
' holding one command's name, ID, paths and shortcut text, and four comparers over that record.
' Two comparers sort records while ignoring case: one by command ID, one by shortcut text. The
' other two decide equality: one by exact command ID, one by any shared shortcut, where a record's
' shortcut text may list several keys joined by "#".
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices.Application
Imports DocumentFormat.OpenXml.Math
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.UI.Events
Imports DocumentFormat.OpenXml.Wordprocessing

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class shortCuts
    Implements IExternalCommand

    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim myCancelState As Boolean = False
        ' The form is built with the cancel flag before anything is shown; if the flag reads True
        ' afterwards, the command reports Failed and the dialog never opens.
        Dim sch As New shortCutsForm(myCancelState)
        If myCancelState Then
            Return Result.Failed
        Else
            ' ShowDialog blocks until the user closes the form.
            sch.ShowDialog()
        End If
    End Function

End Class
Public Class myKeyboardShortcutsEqualityComparerofShortCuts
    Implements IEqualityComparer(Of myKeyboardShortcutsClass)

    Private xExt As String
    Private yExt As String
    Private caseiComp As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        caseiComp = New System.Collections.CaseInsensitiveComparer()
    End Sub
    ''' <summary>
    ''' Two records count as equal when they share at least one shortcut, so "CS#ZZ" equals "ZZ" and
    ''' equals "CS", but "CS" does not equal "ZZ"; all matching is case-sensitive.
    ''' </summary>
    Public Overloads Function Equals(ByVal x As myKeyboardShortcutsClass, ByVal y As myKeyboardShortcutsClass) As Boolean Implements IEqualityComparer(Of myKeyboardShortcutsClass).Equals

        Dim xCombo = x.Shortcuts
        Dim yCombo = y.Shortcuts
        ' With no "#" on either side, a single ordinal string comparison decides.
        If Not xCombo.Contains("#") And Not yCombo.Contains("#") Then
            If xCombo.Equals(yCombo) Then
                Return True
            Else
                Return False
            End If
        Else
            ' Each side becomes a list of its individual shortcuts; a value without "#" becomes a
            ' one-item list.
            Dim xList As New List(Of String)
            If xCombo.Contains("#") Then
                For Each myline In xCombo.Split("#")
                    xList.Add(myline)
                Next
            Else
                xList.Add(xCombo)
            End If
            Dim yList As New List(Of String)
            If yCombo.Contains("#") Then
                For Each myline In yCombo.Split("#")
                    yList.Add(myline)
                Next
            Else
                yList.Add(yCombo)
            End If
            ' Returns on the first shortcut of y found in x, checking y's shortcuts against x's.
            For Each shortcut In yList
                If xList.Contains(shortcut) Then Return True
            Next
            Return False
        End If


    End Function

    ''' <summary>
    ''' Returns the Integer default, 0, for every record, so hash-based callers such as Distinct
    ''' compare every pair through Equals.
    ''' </summary>
    Public Overloads Function GetHashCode(ByVal obj As myKeyboardShortcutsClass) As Integer Implements IEqualityComparer(Of myKeyboardShortcutsClass).GetHashCode

    End Function

End Class

Public Class myKeyboardShortcutsEqualityComparerofcmdID
    Implements IEqualityComparer(Of myKeyboardShortcutsClass)

    Private xExt As String
    Private yExt As String
    Private caseiComp As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        caseiComp = New System.Collections.CaseInsensitiveComparer()
    End Sub
    Public Overloads Function Equals(ByVal x As myKeyboardShortcutsClass, ByVal y As myKeyboardShortcutsClass) As Boolean Implements IEqualityComparer(Of myKeyboardShortcutsClass).Equals

        Dim xCMDID = x.cmdID
        Dim yCMDID = y.cmdID
        ' Plain String.Equals on cmdID, so "ID_SAVE" and "id_save" are treated as different.
        If xCMDID.Equals(yCMDID) Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Overloads Function GetHashCode(ByVal obj As myKeyboardShortcutsClass) As Integer Implements IEqualityComparer(Of myKeyboardShortcutsClass).GetHashCode

    End Function

End Class

Public Class myKeyboardShortcutsComparerofcmdID
    Implements IComparer(Of myKeyboardShortcutsClass)

    Private xExt As String
    Private yExt As String
    Private caseiComp As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        caseiComp = New System.Collections.CaseInsensitiveComparer()
    End Sub


    ''' <summary>
    ''' Orders records by command ID with case ignored, so "ID_Save" and "id_save" sort together and
    ''' compare as 0.
    ''' </summary>
    Public Function Compare(ByVal x As myKeyboardShortcutsClass, ByVal y As myKeyboardShortcutsClass) As Integer Implements IComparer(Of myKeyboardShortcutsClass).Compare
        xExt = x.cmdID
        yExt = y.cmdID
        ' CaseInsensitiveComparer returns a negative, zero or positive value, as List.Sort
        ' expects.
        Return caseiComp.Compare(xExt, yExt)
    End Function

End Class
Public Class myKeyboardShortcutsComparerofShortCuts
    Implements IComparer(Of myKeyboardShortcutsClass)

    Private xExt As String
    Private yExt As String
    Private caseiComp As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        caseiComp = New System.Collections.CaseInsensitiveComparer()
    End Sub


    ''' <summary>
    ''' Orders records by their full shortcut text, "#" separators included, ignoring case.
    ''' </summary>
    Public Function Compare(ByVal x As myKeyboardShortcutsClass, ByVal y As myKeyboardShortcutsClass) As Integer Implements IComparer(Of myKeyboardShortcutsClass).Compare
        xExt = x.Shortcuts
        yExt = y.Shortcuts
        Return caseiComp.Compare(xExt, yExt)
    End Function

End Class

''' <summary>
''' Every field starts as an empty string, so the properties return Nothing only if a caller assigns
''' it.
''' </summary>
Public Class myKeyboardShortcutsClass
    Private mCommandName As String = ""
    Private mCommandID As String = ""
    Private mPaths As String = ""
    Private mShortcuts As String = ""
    Public Property cmdName As String
        Get
            Return mCommandName
        End Get
        Set(value As String)
            mCommandName = value
        End Set
    End Property
    Public Property cmdID As String
        Get
            Return mCommandID
        End Get
        Set(value As String)
            mCommandID = value
        End Set
    End Property
    Public Property Paths As String
        Get
            Return mPaths
        End Get
        Set(value As String)
            mPaths = value
        End Set
    End Property
    ''' <summary>
    ''' May hold several shortcuts separated by "#", which the shortcut equality comparer splits
    ''' apart.
    ''' </summary>
    Public Property Shortcuts As String
        Get
            Return mShortcuts
        End Get
        Set(value As String)
            mShortcuts = value
        End Set
    End Property
End Class
