''' <summary>
''' The plug-in as the host runs it: RevitHost (stubs/RevitHost) opens the sample model, starts ZentaDex through its
''' manifest and runs a command as its ribbon button does, in a process of its own, as the host's session is.
''' </summary>
Public Class RevitHostTests
    Implements IDisposable
    Private Shared ReadOnly bin As String = Path.GetDirectoryName(GetType(RevitHostTests).Assembly.Location)
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "revithost-" & Guid.NewGuid.ToString("N"))).FullName

    ''' <summary>
    ''' A fresh install: Revit.exe, the plug-in, its manifest, data folder and dependencies in a folder of their own,
    ''' no licence and, with request, the request file that the registration dialog leaves in the data folder, so that the
    ''' plug-in starts unlicensed (authlevel -2) instead of showing the dialog. Its message boxes and dialogs are answered
    ''' as Enter would (-answer). A user of its own: home (saved settings) and temp folder (the plug-in's log) are this
    ''' test's folder. Returns what RevitHost printed.
    ''' </summary>
    Private Function runHost(request As Boolean, model As String, ParamArray commands() As String) As String
        For Each f In Directory.GetFiles(bin).Where(Function(x) {".dll", ".exe", ".config", ".addin"}.Contains(Path.GetExtension(x)))
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        Dim data = Directory.CreateDirectory(Path.Combine(dir, "data")).FullName
        For Each f In Directory.GetFiles(Path.Combine(bin, "data")).Where(Function(x) Not Path.GetFileName(x).StartsWith("request"))
            File.Copy(f, Path.Combine(data, Path.GetFileName(f)))
        Next
        If request Then File.WriteAllText(Path.Combine(data, "request.xml"), "<license />")
        Dim start As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(dir, "Revit.exe"), "-answer", model}.Concat(commands).Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("HOME") = dir
        start.EnvironmentVariables("TMPDIR") = dir
        Using p = Process.Start(start)
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(180000) Then
                p.Kill()
                Assert.Fail("RevitHost did not end (a dialog left open?):" & vbLf & output.Result)
            End If
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function param(doc As Document, id As Integer, name As String) As String
        Return doc.GetElement(New ElementId(id)).LookupParameter(name).AsString()
    End Function

    <Fact>
    Public Sub RemovesTheRevisionMarksOfThePickedElements()
        Dim model = Path.Combine(dir, "sample.model")
        File.Copy(Path.Combine(bin, "sample.model"), model)
        Dim output = runHost(True, model, "ZentaDex.about", "ZentaDex.menuControl", "ZentaDex.RemoveRevisionMarker")
        ' Unlicensed, the plug-in goes on to its ribbon (until the first icon, which needs WPF).
        Assert.Contains("Tab ZentaDex" & vbLf & "  Panel Find" & vbLf, output)
        ' Dialogs with no OK button are closed as their close box would: About by its CancelButton, Menu Control (no
        ' button) closed; the run goes on.
        Assert.Contains("[About Revit - CAD host stand-in 2023] -> &OK" & vbLf & "ZentaDex.about: Succeeded" & vbLf &
                        "[Menu Control Form] -> Close" & vbLf & "ZentaDex.menuControl: Succeeded" & vbLf & "ZentaDex.RemoveRevisionMarker: Succeeded", output)
        ' The model file marks rooms 101 (id 14) and 102 (id 15) selected: the picks clear both marks on them; room 201
        ' (id 16), not picked, keeps its own.
        Dim doc = New Autodesk.Revit.ApplicationServices.Application().OpenDocumentFile(model)
        Assert.Equal({"", "", "", ""}, {param(doc, 14, "Revised_ZentaDex"), param(doc, 14, "RevisedBy_ZentaDex"), param(doc, 15, "Revised_ZentaDex"), param(doc, 15, "RevisedBy_ZentaDex")})
        Assert.Equal("2024/05/15 09:12", param(doc, 16, "Revised_ZentaDex"))
        Assert.Equal("akhan", param(doc, 16, "RevisedBy_ZentaDex"))
    End Sub

    ' OutofHours runs the script of the control file that its dialog offers (on first use data/Outofhours.dat) in the
    ' host's process, Revit: each parameter row's value is set on the project information, the unknown keyword is
    ' reported and ends the run; the log and the saved model show it.
    <Fact>
    Public Sub OutOfHoursRunsTheScriptOnTheModel()
        Dim model = Path.Combine(dir, "sample.model")
        File.Copy(Path.Combine(bin, "sample.model"), model)
        Directory.CreateDirectory(Path.Combine(dir, "data"))
        File.WriteAllText(Path.Combine(dir, "data", "Outofhours.dat"), String.Join(vbCrLf, "parameter{Project Name{Night Build", "parameter{Project Number{2025-007", "update{now", "frobnicate{x"))
        Dim output = runHost(True, model, "ZentaDex.outofhours")
        Assert.Contains("[Out of Hours] -> Process" & vbLf & "[ZentaDex] ERROR - Definition - Unknown keyword - frobnicate -> OK" & vbLf, output)
        Assert.Contains("ZentaDex.outofhours: Succeeded", output)
        Assert.Contains("Information,Updated Parameter,Project Name,Night Build" & vbLf & "Information,Updated Parameter,Project Number,2025-007" & vbLf &
                        "ERROR,Definition,Unknown keyword frobnicate" & vbLf, File.ReadAllText(Path.Combine(dir, "revit.log")).Replace(vbCr, ""))
        Dim doc = New Autodesk.Revit.ApplicationServices.Application().OpenDocumentFile(model)
        Assert.Equal({"Night Build", "2025-007"}, {param(doc, 24, "Project Name"), param(doc, 24, "Project Number")})
    End Sub

    <Fact>
    Public Sub WithoutLicenceOrRequestOffersRegistrationAndGoesOnUnlicensed()
        Dim model = Path.Combine(dir, "sample.model")
        File.Copy(Path.Combine(bin, "sample.model"), model)
        Dim output = runHost(False, model)
        ' Enter requests a licence, and in the request form a trial: the request is written to data/request<host>.xml.
        Assert.Contains("[ZentaDex Registration] -> Request License" & vbLf & "[ZentaDex License Generator] -> Request ZentaDex Trial" & vbLf, output)
        Dim data = Path.Combine(dir, "data")
        Dim request = Path.Combine(data, "request" & Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().HostName & ".xml")
        Assert.Equal({request}, Directory.GetFiles(data, "request*.xml"))
        Assert.Contains("<trial>True</trial>", File.ReadAllText(request))
        ' No licence comes of it: the plug-in finds its request, asks no more and goes on unlicensed to its ribbon.
        Assert.Empty(Directory.GetFiles(data, "license*.xml"))
        Assert.Single(output.Split(ControlChars.Lf).Where(Function(l) l.StartsWith("[ZentaDex Registration]")))
        Assert.Contains("Tab ZentaDex" & vbLf & "  Panel Find" & vbLf, output)
        Assert.Contains("Opened " & model, output)
    End Sub

    <Fact>
    Public Sub TheTimeTrackerLogsTheSessionForBelnoRioAnalyse()
        Dim model = Path.Combine(dir, "sample.model")
        File.Copy(Path.Combine(bin, "sample.model"), model)
        ' The tracker's config in the plug-in's data folder: one log for the user, each journal change counted.
        Directory.CreateDirectory(Path.Combine(dir, "data"))
        File.WriteAllText(Path.Combine(dir, "data", "TimeTracker.config"), "singlefile{True" & vbCrLf & "journalchange{0" & vbCrLf)
        Dim started = Now.AddSeconds(-1)
        runHost(True, model, "ZentaDex.RemoveRevisionMarker")
        Dim log = Path.Combine(dir, "data", Environment.UserName & "-TimeTracker.csv")
        ' The session closes its model as it ends.
        Assert.Contains("Document Closing", File.ReadAllText(log))
        LorveRa.AnalyseForm.logfile = log.Replace("/", "\")
        LorveRa.AnalyseForm.readData()
        Dim r = LorveRa.AnalyseForm.dlis.Single()
        Assert.Equal({Environment.UserName, "2024-001", model}, {r.User, r.Project, r.FilePath})
        Assert.InRange(r.RecordTime, started, Now)
    End Sub
End Class
