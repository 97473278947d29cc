' Plain stand-in for the CAD host program itself: the short example that does the host's part and no more, over the
' stand-in host API (stubs/RevitAPI).
'   mono Revit.exe [-answer] <model file> [command class ...]
' It reads the .addin manifests in its own folder (as the host reads its add-ins folder), loads each Application
' entry's assembly (its path relative to the manifest), calls OnStartup, lists the ribbon that the add-ins made and,
' where an OnStartup stops, what stopped it. Then it opens the model file and activates its view, as the host does
' when the user opens it, creates each named command class (its full name, as a ribbon button names it) as the host
' does when the button is pressed, calls Execute over the opened model, prints the Result and message, and saves the
' model file, once the forms that the add-ins left open are closed. At the end it closes the open documents and calls
' OnShutdown.
' The add-ins' forms and message boxes show as in the host. With -answer, for runs that nobody watches (under Xvfb),
' each message box and each modal form of the add-ins is printed and answered with its default button (a form's
' AcceptButton, as Enter would; a form without one, with its button that closes it as OK; a form without either, as
' its close box would, with its CancelButton or else closed), and the run ends after the commands.
Public Module RevitHost

    Private ReadOnly AddIns As New List(Of KeyValuePair(Of Assembly, AddInId))

    <STAThread>
    Function Main(args As String()) As Integer
        Dim answer = args.FirstOrDefault() = "-answer"
        If answer Then
            AnswerMessageBoxes(True)
            args = args.Skip(1).ToArray()
        Else
            ' What an add-in's form throws is reported and the session goes on, as in the host (Mono would close every form).
            AddHandler Windows.Forms.Application.ThreadException, Sub(s, e) Stopped("A form of the add-ins", e.Exception)
        End If
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: mono Revit.exe [-answer] <model file> [command class ...]")
            Return 2
        End If
        Dim app As New Application()
        Dim uiapp As New UIApplication(app)
        Dim uicapp As New UIControlledApplication(app)
        Dim started = StartAddIns(app, uicapp, AppDomain.CurrentDomain.BaseDirectory)

        ' Then the model is opened as the user opens it: the add-ins' DocumentOpening and ViewActivating handlers run.
        Dim doc As Document
        Try
            doc = uiapp.OpenAndActivateDocument(args(0)).Document
        Catch ex As Exception
            Stopped("Opening " & args(0), ex)
            Return 1
        End Try
        Console.WriteLine("Opened " & doc.PathName)

        For Each className In args.Skip(1)
            Run(className, uiapp)
        Next
        ' The forms that the add-ins left open stay for the user until the last one closes; the external events that
        ' their buttons raise run when the message loop is idle.
        Dim shown = Function() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Any(Function(f) f.Visible)
        If Not answer AndAlso shown() Then
            AddHandler Windows.Forms.Application.Idle, Sub() ExternalEvent.RunRaised()
            Dim timer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub() If Not shown() Then Windows.Forms.Application.ExitThread()
            timer.Start()
            Windows.Forms.Application.Run()
            timer.Stop()
        End If
        ' What the last form raised as it closed runs as the host next goes idle, before the model is saved.
        ExternalEvent.RunRaised()
        If args.Length > 1 Then
            doc.Save()
            Console.WriteLine("Saved " & doc.PathName)
        End If
        ' On exit the host closes its open documents (the add-ins' DocumentClosing handlers run).
        For Each d As Document In app.Documents
            d.Close(False)
        Next

        For Each xapp In started
            Try
                Console.WriteLine(xapp.GetType().FullName & ".OnShutdown: " & xapp.OnShutdown(uicapp).ToString())
            Catch ex As Exception
                Stopped(xapp.GetType().FullName & ".OnShutdown", ex)
            End Try
        Next
        Return 0
    End Function

    ' The add-ins of the .addin manifests in the add-ins folder (beside Revit.exe): each Application entry's assembly is loaded, its
    ' OnStartup called, and the ribbon that they made listed.
    Public Function StartAddIns(app As Application, uicapp As UIControlledApplication, addinsFolder As String) As List(Of IExternalApplication)
        Dim started As New List(Of IExternalApplication)
        For Each manifest In Directory.GetFiles(addinsFolder, "*.addin")
            For Each entry In XDocument.Load(manifest).Root.Elements("AddIn").Where(Function(a) CStr(a.Attribute("Type")) = "Application")
                Dim className = entry.Element("FullClassName").Value.Trim()
                ' Joined with "\" as the host's own (Windows) paths are, so that the add-in finds its folder in its
                ' Location as it does there; MONO_IOMAP=all maps the path.
                Dim asmFile = entry.Element("Assembly").Value.Trim()
                Dim asm = Assembly.LoadFrom(If(Path.IsPathRooted(asmFile), asmFile, Path.GetDirectoryName(manifest) & "\" & asmFile))
                Dim id As New AddInId(New Guid(entry.Element("AddInId").Value.Trim()), If(entry.Element("Name")?.Value, ""))
                AddIns.Add(New KeyValuePair(Of Assembly, AddInId)(asm, id))
                app.ActiveAddInId = id
                Dim xapp = DirectCast(Activator.CreateInstance(asm.GetType(className, True)), IExternalApplication)
                started.Add(xapp)
                Try
                    Console.WriteLine(className & ".OnStartup: " & xapp.OnStartup(uicapp).ToString())
                Catch ex As Exception
                    Stopped(className & ".OnStartup", ex)
                End Try
            Next
        Next

        For Each tabName In uicapp.GetRibbonTabNames()
            Dim panels = uicapp.GetRibbonPanels(tabName)
            If panels.Count > 0 Then Console.WriteLine("Tab " & tabName)
            For Each panel In panels
                Console.WriteLine("  Panel " & panel.Name & If(panel.Visible, "", " (hidden)") & If(panel.Enabled, "", " (disabled)"))
                For Each item In panel.GetItems()
                    ListItem(item, "    ")
                Next
            Next
        Next
        Return started
    End Function

    ' A timer of this thread, which ticks while a modal message box waits: Mono's message box is the form that holds
    ' its text in msgbox_text. With dialogs (-answer), the add-ins' own modal form on top, when no message box is open,
    ' is answered the same way, with its AcceptButton; the tests' session fills those forms itself.
    Public Sub AnswerMessageBoxes(Optional dialogs As Boolean = False)
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim shown = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.Visible).ToList()
                Dim boxes = shown.Where(Function(f) f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing).ToList()
                If dialogs AndAlso boxes.Count = 0 Then boxes = shown.Where(Function(f) f.Modal).Reverse().Take(1).ToList()
                For Each box In boxes
                    Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Dim accept = If(box.AcceptButton, If(text Is Nothing, If(OkButton(box), box.CancelButton), Nothing))
                    If accept Is Nothing Then
                        ' A form with neither an OK nor a Cancel button: closed as its close box would, after this tick.
                        If text Is Nothing Then
                            Console.WriteLine("[" & box.Text & "] -> Close")
                            box.BeginInvoke(New Action(AddressOf box.Close))
                        End If
                        Continue For
                    End If
                    Console.WriteLine("[" & box.Text & "] " & If(text Is Nothing, "", CStr(text.GetValue(box)).Replace(vbCr, "").Replace(vbLf, " ") & " ") & "-> " &
                                      DirectCast(accept, Windows.Forms.Control).Text)
                    If text IsNot Nothing Then
                        accept.PerformClick()
                    Else
                        ' Pressed after this tick, so that the timer ticks again for the message boxes that it shows; what
                        ' its handler throws is printed (Mono drops an exception of a BeginInvoke'd call).
                        box.BeginInvoke(New Action(Sub()
                                                       Try
                                                           accept.PerformClick()
                                                       Catch ex As Exception
                                                           Stopped("A form of the add-ins", ex)
                                                       End Try
                                                   End Sub))
                    End If
                Next
            End Sub
        timer.Start()
    End Sub

    ' The first button of a form (by tab order) that closes it as OK, or Nothing.
    Private Function OkButton(c As Windows.Forms.Control) As Windows.Forms.IButtonControl
        For Each child In c.Controls.Cast(Of Windows.Forms.Control)().OrderBy(Function(x) x.TabIndex)
            Dim b = TryCast(child, Windows.Forms.Button)
            If b IsNot Nothing AndAlso b.Visible AndAlso b.DialogResult = Windows.Forms.DialogResult.OK Then Return b
            Dim inner = OkButton(child)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ' What stopped and where: the innermost frame outside the framework.
    Private Sub Stopped(what As String, ex As Exception)
        Console.WriteLine(what & " stopped: " & ex.GetType().FullName & ": " & ex.Message)
        Console.WriteLine("  " & If(ex.StackTrace, "").Split(ControlChars.Lf).Select(Function(l) l.Trim()).
                          FirstOrDefault(Function(l) Not l.StartsWith("at System.") AndAlso Not l.StartsWith("at (wrapper")))
    End Sub

    Private Sub ListItem(item As RibbonItem, indent As String)
        Dim button = TryCast(item, PushButton)
        Console.WriteLine(indent & item.ItemText.Replace(vbCr, "").Replace(vbLf, " ") & If(button Is Nothing, "", " -> " & button.ClassName) &
                          If(item.Enabled, "", " (disabled)"))
        Dim pulldown = TryCast(item, PulldownButton)
        If pulldown IsNot Nothing Then
            For Each b In pulldown.GetItems()
                ListItem(b, indent & "  ")
            Next
        End If
    End Sub

    ' What pressing a button does: the command class of that name in the add-ins' assemblies, made new and executed.
    Public Sub Run(className As String, uiapp As UIApplication)
        Dim t As Type = Nothing
        For Each a In AddIns
            t = a.Key.GetType(className, False, True)
            If t IsNot Nothing Then
                uiapp.Application.ActiveAddInId = a.Value
                Exit For
            End If
        Next
        If t Is Nothing Then
            Console.WriteLine(className & ": no such command class in the add-ins")
            Return
        End If
        Dim message = ""
        ' The host's journal records each command run.
        uiapp.Application.Record("Command " & t.FullName)
        Try
            Dim command = DirectCast(Activator.CreateInstance(t), IExternalCommand)
            Dim result = command.Execute(New ExternalCommandData(uiapp), message, New ElementSet())
            Console.WriteLine(t.FullName & ": " & result.ToString() & If(message = "", "", " - " & message))
        Catch ex As Exception
            Stopped(t.FullName, ex)
        End Try
    End Sub

End Module
