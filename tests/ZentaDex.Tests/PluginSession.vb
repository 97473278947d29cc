<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One host session for the tests of the plug-in's commands, made as RevitHost makes it: the plug-in started once
''' through its manifest (unlicensed, with the request file that its registration dialog leaves), its message boxes
''' answered as Enter would. Everything runs on one thread of its own, as the host's user interface does: a test opens a
''' model, says how a user fills the forms that a command shows, and runs the command as its button would.
''' </summary>
Public Class PluginSession
    Private Shared ReadOnly work As New BlockingCollection(Of Action)
    Private Shared app As Autodesk.Revit.ApplicationServices.Application
    Private Shared uiapp As UIApplication
    Private Shared ReadOnly drivers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private Shared ReadOnly driven As New HashSet(Of Form)
    ' The forms filled so far: once closed they are disposed after the command, as the host's session goes on (Mono
    ' finalizing a form that was shown can fail at exit).
    Private Shared ReadOnly filled As New List(Of Form)
    Private Shared started As Boolean
    Private Shared driverFailure As Exception
    Private Shared stuck As Boolean

    Private Shared Sub Start()
        If started Then Return
        started = True
        ' A user of its own: the plug-in's saved settings (Mono's file registry) start empty in each run, not as earlier
        ' runs on this machine left them.
        Type.GetType("Microsoft.Win32.KeyHandler")?.GetField("user_store", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)?.
            SetValue(Nothing, Path.Combine(Path.GetTempPath(), "zentadex-registry-" & Guid.NewGuid().ToString("N")))
        Dim bin = Path.GetDirectoryName(GetType(PluginSession).Assembly.Location)
        File.WriteAllText(Path.Combine(bin, "data", "request.xml"), "<license />")
        Dim ui As New Thread(Sub()
                                 For Each a In work.GetConsumingEnumerable()
                                     a()
                                 Next
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        OnUi(Sub()
                 app = New Autodesk.Revit.ApplicationServices.Application()
                 uiapp = New UIApplication(app)
                 RevitHost.RevitHost.AnswerMessageBoxes()
                 RevitHost.RevitHost.StartAddIns(app, New UIControlledApplication(app), Path.GetDirectoryName(GetType(PluginSession).Assembly.Location))
                 Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
                 AddHandler timer.Tick, AddressOf driveForms
                 timer.Start()
             End Sub)
    End Sub

    ''' <summary>
    ''' Runs work on the host's thread, as a user works a modeless form between commands.
    ''' </summary>
    Public Shared Sub OnUi(a As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             a()
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            If Not done.Wait(120000) Then
                ' A form left open blocks every later test: its forms are closed so that the session goes on.
                stuck = True
                done.Wait(30000)
                stuck = False
                Throw New TimeoutException("the host's thread did not finish (a form left open, now closed)")
            End If
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Each showing of a form that a driver waits for is handed to the first such driver, as a user fills it and presses
    ' its button.
    Private Shared Sub driveForms(sender As Object, e As EventArgs)
        If stuck Then
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                f.Close()
            Next
            Return
        End If
        ' A form below an open message box can't be reached until the box is answered.
        If Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible AndAlso f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) IsNot Nothing) Then Return
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse driven.Contains(f) Then Continue For
            Dim d = drivers.FirstOrDefault(Function(x) x.Key = f.GetType().Name)
            If d.Value Is Nothing Then Continue For
            drivers.Remove(d)
            driven.Add(f)
            filled.Add(f)
            AddHandler f.VisibleChanged, AddressOf hidden
            ' A driver that fails closes its form, so that the command ends and its test fails instead of hanging.
            Try
                d.Value.Invoke(f)
            Catch ex As Exception
                If driverFailure Is Nothing Then driverFailure = ex
                f.Close()
            End Try
        Next
    End Sub

    Private Shared Sub disposeClosed()
        For Each f In filled.Where(Function(x) Not x.Visible).ToList()
            filled.Remove(f)
            f.Dispose()
        Next
    End Sub

    Private Shared Sub hidden(sender As Object, e As EventArgs)
        Dim f = DirectCast(sender, Form)
        If f.Visible Then Return
        RemoveHandler f.VisibleChanged, AddressOf hidden
        driven.Remove(f)
    End Sub

    ''' <summary>
    ''' Opens a copy of a model file (the sample model when no text is given) as the user opens it.
    ''' </summary>
    Public Shared Function Open(Optional modelText As String = Nothing) As Document
        Start()
        Dim file = Path.Combine(Path.GetTempPath(), "zentadex-" & Guid.NewGuid().ToString("N") & ".model")
        IO.File.WriteAllText(file, If(modelText, IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(PluginSession).Assembly.Location), "sample.model"))))
        Dim doc As Document = Nothing
        OnUi(Sub() doc = uiapp.OpenAndActivateDocument(file).Document)
        Return doc
    End Function

    ''' <summary>
    ''' The next showing of a form of the class named is handed to fill, on the host's thread. The plug-in's classes
    ''' are named, not referenced: the tests reach the plug-in only as the host loads it.
    ''' </summary>
    Public Shared Sub WhenShown(formClass As String, fill As Action(Of Form))
        Start()
        OnUi(Sub() drivers.Add(New KeyValuePair(Of String, Action(Of Form))(formClass, fill)))
    End Sub

    ''' <summary>
    ''' A control of a form by its name, as a user finds it by its place.
    ''' </summary>
    Public Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return DirectCast(f.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Fills a form that a command left open (a modeless one) as a user would, on the host's thread; then the host is
    ''' idle and runs the external events that the form raised. The dialogs these open are handed to the drivers
    ''' registered before, as in Run.
    ''' </summary>
    Public Shared Sub Drive(formClass As String, fill As Action(Of Form))
        OnUi(Sub()
                 Try
                     fill(Application.OpenForms.Cast(Of Form)().Last(Function(f) f.GetType().Name = formClass))
                     ExternalEvent.RunRaised()
                 Finally
                     drivers.Clear()
                     disposeClosed()
                 End Try
             End Sub)
    End Sub

    ''' <summary>
    ''' Runs a command class as its ribbon button does and returns the line that RevitHost prints for it.
    ''' </summary>
    Public Shared Function Run(className As String) As String
        Start()
        Dim output As New StringWriter()
        OnUi(Sub()
                 Dim console = System.Console.Out
                 System.Console.SetOut(output)
                 Try
                     RevitHost.RevitHost.Run(className, uiapp)
                 Finally
                     System.Console.SetOut(console)
                     drivers.Clear()
                     disposeClosed()
                 End Try
             End Sub)
        Dim failure = driverFailure
        driverFailure = Nothing
        If failure IsNot Nothing Then Throw New Exception("a form's driver failed: " & failure.Message & vbLf & output.ToString(), failure)
        Return output.ToString()
    End Function

    ''' <summary>
    ''' Clicks a control as the mouse does (its Click event), for the controls that have no PerformClick.
    ''' </summary>
    Public Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Sets a shared field of the plug-in's Command module, as its settings would.
    ''' </summary>
    Public Shared Sub SetCommandField(name As String, value As Object)
        AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = "ZentaDex").GetType("ZentaDex.Command").GetField(name).SetValue(Nothing, value)
    End Sub
End Class
