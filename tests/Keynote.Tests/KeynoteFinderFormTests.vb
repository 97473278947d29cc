' The jobs of Keynote.exe, each through KeynoteFinderForm as the program builds it: the command
' line is handed in the way My.Application reads it, and the grids are read as the user sees them.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit
Imports zentadex

''' <summary>
''' xUnit makes a new instance for each test and calls Dispose after it, so the constructor and
''' Dispose together clear the saved settings on both sides of every test; the restore test depends
''' on starting with none.
''' </summary>
Public Class KeynoteFinderFormTests
    Implements IDisposable
    ''' <summary>
    ''' One fixed folder under the temp path serves every test and every run; CreateDirectory
    ''' returns the folder if it already exists, and each file written into it is overwritten.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "keynote-tests")).FullName
    ''' <summary>
    ''' Declared after dir because field initialisers run in order and Keynotes reads dir. Group
    ''' lines carry two tab-separated fields (code, description); item lines carry a third, the code
    ''' of their group.
    ''' </summary>
    Private ReadOnly fileA As String = Keynotes("a.txt", "Division 01" & vbTab & "General", "01 10 00" & vbTab & "Summary" & vbTab & "Division 01",
        "01 20 00" & vbTab & "Price and Payment" & vbTab & "Division 01", "Division 08" & vbTab & "Openings",
        "08 11 13" & vbTab & "Hollow Metal Doors and Frames" & vbTab & "Division 08", "08 14 16" & vbTab & "Flush Wood Doors" & vbTab & "Division 08")

    ''' <summary>Each test starts as a first start, with no saved settings, and leaves none.</summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' DeleteSetting raises ArgumentException when nothing is saved under that key, as on a
            ' first start, so only that case is ignored and any other exception still fails the
            ' test.
            DeleteSetting("ZentaDex", "KeyNoteFind")
        Catch ex As ArgumentException
        End Try
    End Sub

    Private Function Keynotes(name As String, ParamArray lines() As String) As String
        Dim p As String = Path.Combine(dir, name)
        ' Lines are joined with CRLF and end with one, so the last line is complete like the
        ' others.
        File.WriteAllText(p, String.Join(vbCrLf, lines) & vbCrLf)
        Return p
    End Function

    ''' <summary>A new process's start: shared state unset and the command line given.</summary>
    Private Shared Function Start(ParamArray args() As String) As KeynoteFinderForm
        ' These Shared fields outlive a form within the test process; left set, a later Start
        ' would see the files of the test before.
        KeynoteFinderForm.file1 = Nothing : KeynoteFinderForm.file2 = Nothing
        KeynoteFinderForm.f1 = Nothing : KeynoteFinderForm.f2 = Nothing
        KeynoteFinderForm.extSet = False
        ' My.Application is reached through the non-public Application property of the generated
        ' My.MyProject type, the same object the form reads.
        Dim app As Object = GetType(KeynoteFinderForm).Assembly.GetType("zentadex.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        ' Setting the base class's non-public command line collection makes
        ' My.Application.CommandLineArgs return args, so the form is built as if the process had
        ' been started with them.
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app, New ReadOnlyCollection(Of String)(args))
        Return New KeynoteFinderForm()
    End Function

    Private Shared Function Grid(f As Form, name As String) As DataGridView
        ' Controls(name) searches only the form's direct children and gives Nothing for an unknown
        ' name, so a grid moved into a container makes the tests fail here.
        Return CType(f.Controls(name), DataGridView)
    End Function

    Private Shared Function Codes(g As DataGridView) As String()
        ' Cell 0 of each row holds the code; the array keeps the grid's row order, which the
        ' asserts compare exactly.
        Return g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
    End Function

    Private Shared Function ColourOf(g As DataGridView, code As String) As Color
        ' A comparison's colour sits on the description cell, cell 1; First throws when no row has
        ' the code.
        Return g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = code).Cells(1).Style.BackColor
    End Function

    <Fact>
    Public Sub OpensTheFileGivenOnTheCommandLine()
        Using f = Start(fileA)
            Dim g = Grid(f, "dgv1")
            ' Group lines appear as rows too, in file order, ahead of their items.
            Assert.Equal({"Division 01", "01 10 00", "01 20 00", "Division 08", "08 11 13", "08 14 16"}, Codes(g))
            Assert.Equal({"01 10 00", "Summary", "Division 01"}, g.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
            ' A group line has no third field, so its group cell reads as an empty string.
            Assert.Equal("", CStr(g.Rows(0).Cells(2).Value))
            ' One file is not compared, so no row is coloured.
            Assert.True(g.Rows(5).Cells(1).Style.BackColor.IsEmpty)
        End Using
    End Sub

    <Fact>
    Public Sub ReadsAndComparesFilesWithoutGroups()
        Dim two = Keynotes("two.txt", "A10" & vbTab & "Door", "A20" & vbTab & "Window")
        ' The same file on both sides: every code matches in code and description, which gives
        ' GreenYellow.
        Using f = Start(two, two)
            Dim g = Grid(f, "dgv1")
            Assert.Equal({"A10", "A20"}, Codes(g))
            Assert.Equal("Window", CStr(g.Rows(1).Cells(1).Value))
            Assert.Equal(Color.GreenYellow, ColourOf(Grid(f, "dgv2"), "A20"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchesCodesAndDescriptions()
        Using f = Start(fileA)
            Dim search = CType(f.Controls("tbSearch1"), TextBox), byCode = CType(f.Controls("cbCode"), CheckBox), byDesc = CType(f.Controls("cbDesc"), CheckBox)
            byDesc.Checked = True
            search.Text = "DOORS"
            ' With descriptions searched, "DOORS" matches both door descriptions whatever their
            ' case, and the matches fill the second grid.
            Assert.Equal({"08 11 13", "08 14 16"}, Codes(Grid(f, "dgv2")))
            ' ";" asks for every term, and "^" for a start.
            search.Text = "door;^flush"
            Assert.Equal({"08 14 16"}, Codes(Grid(f, "dgv2")))
            byDesc.Checked = False
            byCode.Checked = True
            ' Only codes are searched now: "^08" matches codes that begin with 08, so "Division
            ' 08", which merely contains 08, is left out.
            search.Text = "^08"
            Assert.Equal({"08 11 13", "08 14 16"}, Codes(Grid(f, "dgv2")))
        End Using
    End Sub

    <Fact>
    Public Sub ComparesTwoFilesInTheFormsColours()
        Dim fileB = Keynotes("b.txt", "01 10 00" & vbTab & "Summary of Work" & vbTab & "Division 01", "01 20 00" & vbTab & "Price and Payment" & vbTab & "Division 01",
                            "08 11 13" & vbTab & "Hollow Metal Doors and Frames" & vbTab & "Division 01", "08 71 00" & vbTab & "Door Hardware" & vbTab & "Division 08")
        Using f = Start(fileA, fileB)
            Dim g1 = Grid(f, "dgv1"), g2 = Grid(f, "dgv2")
            ' File B has no group lines, so the second grid holds just its four items.
            Assert.Equal({"01 10 00", "01 20 00", "08 11 13", "08 71 00"}, Codes(g2))
            Assert.Equal(Color.GreenYellow, ColourOf(g1, "01 20 00"))
            ' Present in both files but with another description ("Summary of Work") gives
            ' LightBlue; 08 11 13 below differs only in its group, Division 01 in B, and is
            ' LightBlue too, while 08 14 16 and 08 71 00 each exist in one file only and get
            ' PaleVioletRed.
            Assert.Equal(Color.LightBlue, ColourOf(g1, "01 10 00"))
            Assert.Equal(Color.LightBlue, ColourOf(g1, "08 11 13"))
            Assert.Equal(Color.PaleVioletRed, ColourOf(g1, "08 14 16"))
            Assert.Equal(Color.GreenYellow, ColourOf(g2, "01 20 00"))
            Assert.Equal(Color.PaleVioletRed, ColourOf(g2, "08 71 00"))
        End Using
        ' Lines with a fourth field: three columns are shown, and the groups still compared.
        Using f = Start(Keynotes("c.txt", "A10" & vbTab & "Door" & vbTab & "G1" & vbTab & "note"), Keynotes("d.txt", "A10" & vbTab & "Door" & vbTab & "G2" & vbTab & "note"))
            Assert.Equal(Color.LightBlue, ColourOf(Grid(f, "dgv1"), "A10"))
        End Using
    End Sub

    ' Clicking a code selects that code's row alone in the other grid, however many rows were selected there.
    <Fact>
    Public Sub ClickingACodeSelectsItInTheOtherGrid()
        Using f = Start(fileA, fileA)
            ' Shown so that the grids have handles and their row selection takes effect.
            f.Show()
            Dim g1 = Grid(f, "dgv1"), g2 = Grid(f, "dgv2")
            g2.Rows(0).Selected = True
            g2.Rows(1).Selected = True
            ' The current cell is set as a click on the cell sets it; OnCellClick is protected, so
            ' the click is raised through reflection.
            g1.CurrentCell = g1.Rows(4).Cells(0)
            GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(g1, {New DataGridViewCellEventArgs(0, 4)})
            Assert.Equal({"08 11 13"}, g2.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RestoresSettingsAndColumnWidthsAtTheNextStart()
        Dim widths As String
        Using f = Start(fileA)
            f.Show()
            CType(f.Controls("tbSearch1"), TextBox).Text = "door"
            CType(f.Controls("cbDesc"), CheckBox).Checked = True
            Grid(f, "dgv1").Columns(0).Width = 150
            ' Widths are compared in the form's own string form, so the test does not depend on
            ' how that string is built.
            widths = f.getDGVColWidths(Grid(f, "dgv1"))
            f.Location = New Point(40, 30)
            ' Closing saves the search text, the check boxes, the column widths and the location;
            ' the second Start reads them back.
            f.Close()
        End Using
        Using f = Start(fileA)
            f.Show()
            Assert.Equal("door", f.Controls("tbSearch1").Text)
            Assert.True(CType(f.Controls("cbDesc"), CheckBox).Checked)
            ' The restored search is applied again at start, so the second grid is already
            ' filtered without typing.
            Assert.Equal({"08 11 13", "08 14 16"}, Codes(Grid(f, "dgv2")))
            Assert.Equal(widths, f.getDGVColWidths(Grid(f, "dgv1")))
            Assert.Equal(New Point(40, 30), f.Location)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ReportsADuplicatedCodeAndKeepsItsFirstRow()
        Dim dup = Keynotes("dup.txt", "01 20 00" & vbTab & "Price and Payment" & vbTab & "Division 01", "01 20 00" & vbTab & "Price Changes" & vbTab & "Division 01")
        Dim other = Keynotes("other.txt", "01 20 00" & vbTab & "Price and Payment" & vbTab & "Division 01", "01 20 00" & vbTab & "Price Changes" & vbTab & "Division 01")
        Dim report As String() = Nothing
        ' A Windows Forms timer ticks on the UI thread, also inside the message loop of a modal
        ' box, so it can read and close the error report while Show has not yet returned.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Text = "Keynote File Errors")
                               If box Is Nothing Then Return
                               t.Stop()
                               ' Only the report's first row is read: the duplicated code, the
                               ' message, then the description and group of the second line,
                               ' showing that the later line is the one dropped.
                               report = box.Controls.OfType(Of DataGridView).First().Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()
                               box.Close()
                           End Sub
        t.Start()
        Using f = Start(dup, other)
            f.Show()
            ' Stopped here as well in case no report appeared; report then stays Nothing and the
            ' assert below fails.
            t.Stop()
            Assert.Equal({"01 20 00", "Key File Error: Duplicated Code. Omitted", "Price Changes", "Division 01"}, report)
            ' Each file's first row of the code is the one compared, and they match.
            Assert.Equal(Color.GreenYellow, ColourOf(Grid(f, "dgv2"), "01 20 00"))
            f.Close()
        End Using
    End Sub
End Class
