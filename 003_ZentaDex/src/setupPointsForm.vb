' Provides a Revit form for choosing point-setup options, such as the generic model family and
' type, numbering prefix and start, detail level, coordinate basis and the Excel import and map
' files. The constructor fills the family list from the open document, then calls setvars(False).
' setvars(True) runs when the form closes and when a command button is clicked. Picking a family
' reloads the type list from that family's symbols. The browse buttons write the chosen paths into
' text boxes, and double-clicking a path box hands its text to ArExplorer.
Imports Autodesk.Revit.DB

Public Class setupPointsForm
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = arHelpFile
        ' The family list is filled before setvars(False), so the saved FamName text can match an
        ' entry that already exists.
        ComboFam.DataSource = getAllGenericFamilies()
        setvars(False)
    End Sub
    Private Sub thisFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Public Sub setvars(ByVal mode As Boolean)
        ' The same mode flag goes to the form helper and to every getSetStrVar call, so all
        ' controls move in one direction on each call.
        getsetForm(Me, mode,
                   setFormLocationType.resizeFormAndControls,
                   True, False, False, "", False, Nothing)
        getSetStrVar("setupPoints", cbFirstIsMajor.Checked, "FirstIsMajor", mode, True, False, Nothing)
        getSetStrVar("setupPoints", cbSuffix.Checked, "Suffix", mode, False, False, Nothing)
        getSetStrVar("setupPoints", cbCenter.Checked, "Center", mode, True, False, Nothing)
        getSetStrVar("setupPoints", tbPrefix.Text, "PrefixText", mode, "SOP", False, Nothing)
        getSetStrVar("setupPoints", tbStartNo.Text, "StartNo", mode, "1", False, Nothing)
        getSetStrVar("setupPoints", cbCurves.Checked, "TessellateCurves", mode, False, False, Nothing)
        ' The three detail radio buttons are each stored under their own key, with Coarse
        ' defaulting to True and the others to False. The same pattern applies to the two
        ' coordinate buttons, which default to project coordinates.
        getSetStrVar("setupPoints", rbCoarse.Checked, "Coarse", mode, True, False, Nothing)
        getSetStrVar("setupPoints", rbMedium.Checked, "Medium", mode, False, False, Nothing)
        getSetStrVar("setupPoints", rbFine.Checked, "Fine", mode, False, False, Nothing)
        getSetStrVar("setupPoints", cbNested.Checked, "ProcessNested", mode, False, False, Nothing)
        getSetStrVar("setupPoints", cbConcreteWalls.Checked, "ProcessConcreteWalls", mode, False, False, Nothing)
        getSetStrVar("setupPoints", ComboFam.Text, "FamName", mode, "SharedSetoutPoint", False, Nothing)
        getSetStrVar("setupPoints", comboType.Text, "FamType", mode, "SharedSetoutPoint", False, Nothing)
        ' The default paths join a folder global with the result of excelFileName for the given
        ' key.
        getSetStrVar("setupPoints", tbImportFile.Text, "ImportFile", mode, arSaveTo & excelFileName("points"), False, Nothing)
        getSetStrVar("setupPoints", tbMapFile.Text, "MapFile", mode, arData & excelFileName("surveyCodeMap"), False, Nothing)
        getSetStrVar("setupPoints", tbFamFolder.Text, "FamFolder", mode, arFamilies, False, Nothing)
        getSetStrVar("setupPoints", rbProj.Checked, "ProjCoord", mode, True, False, Nothing)
        getSetStrVar("setupPoints", rbSurvey.Checked, "SurveyCoord", mode, False, False, Nothing)
        getSetStrVar("setupPoints", cbFirstAsOrigin.Checked, "FirstAsOrigin", mode, False, False, Nothing)

    End Sub
    Private Function getAllGenericFamilies() As List(Of String)
        'Get a list of the generic model families
        Dim comboList As List(Of Element) =
            New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_GenericModel).WhereElementIsElementType().ToElements()
        Dim nameList As New List(Of String)
        For Each item As Element In comboList
            Dim fam As FamilySymbol = TryCast(item, FamilySymbol)
            ' A family with several types yields one symbol per type, so the name check keeps each
            ' family name once, in the order the collector returns them.
            If fam IsNot Nothing AndAlso Not nameList.Contains(fam.Family.Name) Then
                nameList.Add(fam.Family.Name)
            End If
        Next
        Return nameList
    End Function
    Private Function getSymbolsForFamily(fName As String) As List(Of String)
        ' A null or blank name returns Nothing, and the caller then leaves comboType untouched.
        If String.IsNullOrWhiteSpace(fName) Then Return Nothing

        Dim fID As ElementId = getFamilybyName(fName, Nothing).Id
        ' FamilySymbolFilter keeps only the symbols that belong to the family found by name.
        Dim fSymFilter As FamilySymbolFilter = New FamilySymbolFilter(fID)
        Dim fSymList As List(Of Element) =
            New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_GenericModel).WherePasses(fSymFilter).ToElements()


        Dim nList As List(Of String) = New List(Of String)
        For Each Item As Element In fSymList
            Dim name = Item.Name
            ' Duplicate type names are skipped, so each name appears only once in the list.
            If Not nList.Contains(name) Then
                nList.Add(name)
            End If
        Next
        Return nList

    End Function
    Private Sub cmdMarkAll_Click(sender As Object, e As EventArgs) Handles cmdMarkAll.Click, cmdMarkAll.Click, cmdRenumber.Click, cmdSelect.Click, cmdCancel.Click
        setvars(True)
    End Sub

    Private Sub ComboFam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboFam.SelectedIndexChanged
        ' SelectedItem is passed through CStr because the combo is bound to a list of strings.
        Dim List = getSymbolsForFamily(CStr(ComboFam.SelectedItem))
        If List Is Nothing Then Exit Sub
        ' The upper bound is Count minus 1 because VB array bounds are inclusive. For example,
        ' three types give Names(2), which holds indices 0 to 2.
        Dim lCount = List.Count() - 1
        Dim Names(lCount) As String
        List.CopyTo(Names)
        comboBoxStuffer(Names, comboType, True, False)
        ' After the refill, the first type is selected so comboType always shows an entry from the
        ' chosen family.
        comboType.SelectedIndex = 0
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        ' The current path is split into a file name and a folder, so the dialog opens at the file
        ' already set.
        Dim fName = getFileNameOrPath(tbImportFile.Text, False, False)
        Dim sDir = getFileNameOrPath(tbImportFile.Text, True, False)
        Dim retFile = browseForExcelFile(fName,
                                             sDir,
                                             False,
                                             "Select file",
                                             False,
                                             False,
                                             False)
        ' The text box changes only when the dialog returns a file, so the existing path stays
        ' otherwise.
        If retFile IsNot Nothing Then
            tbImportFile.Text = retFile
        End If
    End Sub
    Private Sub cmdBrowseMap_Click(sender As Object, e As EventArgs) Handles cmdBrowseMap.Click
        Dim fName = getFileNameOrPath(tbMapFile.Text, False, False)
        Dim sDir = getFileNameOrPath(tbMapFile.Text, True, False)
        Dim retFile = browseForExcelFile(fName,
                                             sDir,
                                             False,
                                             "Select file",
                                             False,
                                             False,
                                             False)
        If retFile IsNot Nothing Then
            tbMapFile.Text = retFile
        End If
    End Sub

    ''' <summary>
    ''' This handler runs on DoubleClick, not on a text change, and passes the box's path to
    ''' ArExplorer.
    ''' </summary>
    Private Sub tbImportFile_TextChanged(sender As Object, e As EventArgs) Handles tbImportFile.DoubleClick
        ArExplorer(tbImportFile.Text)
    End Sub
    Private Sub tbMapFile_TextChanged(sender As Object, e As EventArgs) Handles tbMapFile.DoubleClick
        ArExplorer(tbMapFile.Text)
    End Sub

    Private Sub cmdImpEdit_Click(sender As Object, e As EventArgs) Handles cmdImpEdit.Click
        ExcelOpen(tbImportFile.Text, False, False)
    End Sub

    Private Sub cmdMapEdit_Click(sender As Object, e As EventArgs) Handles cmdMapEdit.Click
        ExcelOpen(tbMapFile.Text, False, False)
    End Sub

    Private Sub cmdFamFolder_Click(sender As Object, e As EventArgs) Handles cmdFamFolder.Click
        ' The current folder is the starting point, and the text box is replaced only when a
        ' folder comes back.
        Dim retFile = browseForFolder(tbFamFolder.Text, "Select the folder to be used", False)
        If retFile IsNot Nothing Then
            tbFamFolder.Text = retFile
        End If
    End Sub
End Class
