' Helpers shared on the ProcessFiles command class open or delete its working files: the process
' log, the family or shared parameter text files and the CSV scan report. Text files open in
' notepad, and the CSV opens in its default application. The report search reads matching rows
' from the CSV, lets the user pick some and opens those paths as Revit documents through uiapp.
' Two reflection helpers read non-public fields of Revit objects. Small data types hold family
' parameter details, a process-wide message buffer and category rows that serialize to
' brace-delimited text.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class ProcessFiles
    Implements IExternalCommand

    ''' <summary>
    ''' With newFile set, the user is asked to confirm deletion of process.log in
    ''' Command.arLogfolder; otherwise the log opens in notepad. The result is -1 when the file was
    ''' deleted or opened. It is 0 when the user declines, when the file is absent, or when the
    ''' delete fails, because the False return converts to 0.
    ''' </summary>
    Public Shared Function openLog(Optional newFile As Boolean = False) As Integer
        'open a log file in notepad
        Dim shret As Integer
        Dim logFilename As String = Command.arLogfolder & "process" & ".log"
        If newFile Then
            If MsgBox("Delete " & logFilename, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                If File.Exists(logFilename) Then
                    Try
                        File.Delete(logFilename)
                        Return -1
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return False
                    End Try
                End If
            Else
                Return 0
            End If
        Else
            ' The path is passed through Utils.wrap before being added to the notepad command
            ' line, and Shell does not wait for notepad to exit.
            shret = Shell("notepad " & Utils.wrap(logFilename, False, False, ","), AppWinStyle.NormalFocus, False, -1)
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Any non-empty pType switches the target from familyparameter.txt to sharedparameter.txt in
    ''' cntrlDirectory. The confirm, delete and notepad steps and the -1/0 results are the same as
    ''' in openLog.
    ''' </summary>
    Public Shared Function openFamParam(Optional pType As String = "", Optional newFile As Boolean = False) As Integer
        'open a parameter file in notepad
        Dim shret As Integer
        Dim logFilename As String
        logFilename = cntrlDirectory & "familyparameter" & ".txt"
        If pType <> "" Then
            logFilename = cntrlDirectory & "sharedparameter" & ".txt"
        End If

        If newFile Then
            If MsgBox("Delete " & logFilename, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                If File.Exists(logFilename) Then
                    Try
                        File.Delete(logFilename)
                        Return -1
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return False

                    End Try
                End If
            Else
                Return 0
            End If
        Else
            shret = Shell("notepad " & Utils.wrap(logFilename, False, False, ","), AppWinStyle.NormalFocus, False, -1)
            Return -1
        End If
    End Function


    ''' <summary>
    ''' An empty fname falls back to scanOutputFile. With newFile set, a missing file counts as
    ''' success (True), and a confirmed, successful delete also returns True. Declining the delete
    ''' reaches no Return, so the result is False.
    ''' </summary>
    Public Shared Function openCSV(Optional newFile As Boolean = False, Optional fname As String = "", Optional notFoundMessage As String = "", Optional waitForClose As Boolean = False) As Boolean
        'open a log file in excel
        Dim shret As Integer
        If fname = "" Then fname = scanOutputFile
        If newFile And File.Exists(fname) Then
            If MsgBox("Delete " & fname, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Try
                    File.Delete(fname)
                    Return True
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            End If
        ElseIf newFile And Not File.Exists(fname) Then
            Return True
        ElseIf File.Exists(fname) Then
            ' The value from openFileInDefApp is stored but then replaced, so callers get True
            ' whenever the file exists.
            openCSV = Utils.openFileInDefApp(fname, waitForClose, False)
            Return True
        Else
            If notFoundMessage = "" Then
                MsgBox("File " & fname & " does not exist.")
            Else
                MsgBox(notFoundMessage)
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' With no declared return type this returns Object. It returns False only when the report file
    ''' is missing, and otherwise Nothing.
    ''' </summary>
    Public Shared Function searchReport(Optional fname As String = "", Optional notFoundMessage As String = "")
        'search the report and open the selected files
        Dim shret As Integer
        If fname = "" Then fname = scanOutputFile
        If File.Exists(fname) Then
            Dim uform As System.Windows.Forms.DialogResult = DialogResult.None
            Dim searchText As String
            ' uform receives the dialog result, and the search goes ahead only when the user
            ' confirms with OK.
            searchText = Utils.getUserInput("Report file searcher", "String to search for", "", uform, False, 0, 10)
            If uform.Equals(System.Windows.Forms.DialogResult.OK) Then
                ' ExcelRead is given the search text, so ret holds the rows returned for that
                ' string. A null or empty array skips the selection dialog.
                Dim ret As String(,) = Utils.ExcelRead(fname, 0, 0, False, -2, searchText, False, False, False, False, "Select Sheet")
                If Not ret Is Nothing AndAlso ret.GetUpperBound(0) >= 0 Then
                    ' The found rows go into a selection dialog with searchText passed for
                    ' highlighting. The reply is the chosen rows joined by vbCrLf, with
                    ' comma-separated fields.
                    Dim msg As String = Utils.advancedErrorlogbox(ret, "Select files to open", "Open", ",", Nothing, True, 1, vbCrLf, True, Nothing, False, 0, False, Nothing, True, True, True, {searchText}, True, True, False, Nothing, Nothing, Nothing, False, "", Nothing, False)

                    ' A reply of "2" means nothing is opened.
                    If msg <> "2" Then
                        Dim stx(,) As String

                        ' Each selected line becomes a row and its first column is taken as a
                        ' document path.
                        stx = Utils.stringToArray(msg, False, vbCrLf, ",", -1, -1)
                        Dim lstElem As New List(Of String)
                        For idx = 0 To stx.GetUpperBound(0)
                            Debug.Print(stx(idx, 0))
                            ' lstElem keeps each path to one open call. For example, the rows
                            ' "A.rvt,x" and "A.rvt,y" open A.rvt only once.
                            If Not lstElem.Contains(stx(idx, 0)) Then
                                uiapp.OpenAndActivateDocument(stx(idx, 0))
                                lstElem.Add(stx(idx, 0))
                            End If
                        Next
                    End If
                End If
            End If
        Else
            If notFoundMessage = "" Then
                MsgBox("File " & fname & " does not exist.")
            Else
                MsgBox(notFoundMessage)
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Opens the file named by the application's SharedParametersFilename in notepad. Dir returns
    ''' an empty string when no such file exists, and the function then returns 0 instead of -1.
    ''' </summary>
    Public Shared Function openDefFam() As Integer
        'open the shared parameter file in notepad
        Dim shret As Integer
        Dim flnm As String = app.SharedParametersFilename
        If Dir(flnm, FileAttribute.Normal) <> "" Then
            shret = Shell("notepad " & Utils.wrap(flnm, False, False, ","), AppWinStyle.NormalFocus, False, -1)
            Return -1
        Else
            Return 0
        End If
    End Function

    'https://www.revitapidocs.com/2017/697c8f9c-2cd8-b2f4-8a0a-3c636d44977e.htm
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
        ' Assigns to the ByRef target and returns the same value, so an assignment can be used
        ' inside an expression.
        target = value
        Return value
    End Function
    ''' <summary>
    ''' Revit does not expose the shared state of a FamilyParameter directly, so the non-public
    ''' m_Parameter field is read by reflection. guid stays empty unless that field exists and its
    ''' Parameter reports IsShared. The Boolean result mirrors IsShared, and it is False when the
    ''' field is not found.
    ''' </summary>
    Private Function GetFamilyParamGuid(fp As FamilyParameter, ByRef guid As String) As Boolean
        guid = String.Empty
        Dim exists As Boolean = False
        Dim field As FieldInfo = fp.GetType().GetField("m_Parameter", BindingFlags.Instance Or BindingFlags.NonPublic)
        If field IsNot Nothing Then
            'check IsShared property
            Dim param As Parameter = TryCast(field.GetValue(fp), Parameter)
            exists = param.IsShared
            If exists Then
                guid = param.GUID.ToString()
            End If
        End If
        Return exists
    End Function
    Public Shared Function setCategoryMaterialtoNothinga(famcat As Category)

        ' Uses the runtime type of the Category, so the field lookups depend on the members that
        ' concrete type declares.
        Dim t As Type = famcat.GetType()
        Dim FieldInfoArr As FieldInfo() = t.GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim FieldInfo As FieldInfo = t.GetField("m_pSubCategories", BindingFlags.NonPublic Or BindingFlags.Instance)

        Dim subcats As Object = FieldInfo.GetValue(famcat)


        ' Reads every non-public instance field value and attempts a CategoryNameMap cast on each.
        ' Values of any other type become Nothing.
        For idx = 0 To FieldInfoArr.GetUpperBound(0)
            Dim fieldData As Object = FieldInfoArr(idx).GetValue(famcat)
            Dim TheType As CategoryNameMap = TryCast(fieldData, CategoryNameMap)
        Next

    End Function

    Public Enum myParameterSort
        None
        Ascending
        ByList
        Both

    End Enum

End Class
''' <summary>
''' Read-only record of one family parameter. The private parameterless constructor means instances
''' can only be built with all five values supplied.
''' </summary>
Class FamilyParam

    Private m_name As String
    Private m_group As BuiltInParameterGroup
    Private m_type As ForgeTypeId
    Private m_isInstance As Boolean
    Private m_Value As String

    Public ReadOnly Property Name As String
        Get
            Return m_name
        End Get
    End Property

    Public ReadOnly Property [Group] As BuiltInParameterGroup
        Get
            Return m_group
        End Get
    End Property

    Public ReadOnly Property [Type] As ForgeTypeId
        Get
            Return m_type
        End Get
    End Property

    Public ReadOnly Property IsInstance As Boolean
        Get
            Return m_isInstance
        End Get
    End Property
    Public ReadOnly Property Value As String
        Get
            Return m_Value
        End Get
    End Property
    Private Sub New()
    End Sub

    Public Sub New(name As String, group As BuiltInParameterGroup, type As ForgeTypeId, isInstance As Boolean, Value As String)
        m_name = name
        m_group = group
        m_type = type
        m_isInstance = isInstance
        m_Value = Value
    End Sub
End Class

Module mymessagemanager

    ''' <summary>
    ''' Module-level storage, so a single StringBuilder is shared by all callers until the setter
    ''' replaces it.
    ''' </summary>
    Private m_messageBuff As New System.Text.StringBuilder

    Public Property MessageBuff As System.Text.StringBuilder
        Get
            Return m_messageBuff
        End Get
        Set(value As System.Text.StringBuilder)
            m_messageBuff = value
        End Set
    End Property

End Module
''' <summary>
''' One category or subcategory row with colour, pattern and count fields, all stored as plain
''' properties.
''' </summary>
Public Class myCatInfo
    Property FamilyType As String
    Property Subcategory As String
    Property Red As Integer
    Property Green As Integer
    Property Blue As Integer
    Property Proj As String
    Property Cut As String
    Property Material As String
    Property LinePat As String
    Property Information As String
    Property Count As String
    Private mItemCount As String
    Property ItemCount As String
        Get
            ' An unset or empty item count reads as "0", so the serialized row always ends with a
            ' number.
            If String.IsNullOrEmpty(mItemCount) Then
                Return 0
            Else
                Return mItemCount
            End If
        End Get
        Set(value As String)
            mItemCount = value
        End Set
    End Property
    Property MoveTo As String
    Public ReadOnly Property asString() As String
        Get
            Dim temp As String
            temp = ""
            ' temp holds LinePat and its delimiter, which are inserted between Cut and Material in
            ' the joined string.
            temp = LinePat & "{"

            ' The fields are joined with "{" in a fixed order: FamilyType, Subcategory, Red,
            ' Green, Blue, Proj, Cut, LinePat, Material, Information, Count, ItemCount. Colours
            ' become decimal text, so Red = 255 gives "255". There is no trailing delimiter.
            Return FamilyType & "{" &
                Subcategory & "{" &
                Red & "{" &
                Green & "{" &
                Blue & "{" &
                Proj & "{" &
                Cut & "{" &
            temp &
                Material & "{" &
                Information & "{" &
                Count & "{" &
                ItemCount
        End Get
    End Property
    ''' <summary>
    ''' Same order as asString but without Count and ItemCount, and it ends with a trailing "{"
    ''' after Information. Two rows differing only in their counts therefore produce equal strings.
    ''' </summary>
    Public ReadOnly Property asStringNoCount() As String
        Get
            Dim temp As String
            temp = ""
            temp = LinePat & "{"

            Return FamilyType & "{" &
                Subcategory & "{" &
                Red & "{" &
                Green & "{" &
                Blue & "{" &
                Proj & "{" &
                Cut & "{" &
            temp &
                Material & "{" &
                Information & "{"
        End Get
    End Property

End Class
