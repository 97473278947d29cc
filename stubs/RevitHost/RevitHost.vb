' Plain stand-in for the CAD host program itself: the short example that does the host's part and no more, over the
' stand-in host API (stubs/RevitAPI).
'   mono RevitHost.exe <model file> [command class ...]
' It opens the model file, reads the .addin manifests in its own folder (as the host reads its add-ins folder), loads
' each Application entry's assembly (its path relative to the manifest), calls OnStartup, lists the ribbon that the
' add-ins made and, where an OnStartup stops, what stopped it. Then it creates each named command class (its full
' name, as a ribbon button names it) as the host does when the button is pressed, calls Execute over the opened
' model, prints the Result and message, and saves the model file. OnShutdown is called at the end.
Module RevitHost

    Private ReadOnly AddIns As New List(Of KeyValuePair(Of Assembly, AddInId))

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: mono RevitHost.exe <model file> [command class ...]")
            Return 2
        End If
        Dim app As New Application()
        Dim doc As Document
        Try
            doc = app.OpenDocumentFile(args(0))
        Catch ex As Exception
            Console.Error.WriteLine("Cannot open " & args(0) & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("Opened " & doc.PathName)
        Dim uiapp As New UIApplication(app)
        Dim uicapp As New UIControlledApplication(app)

        Dim started As New List(Of IExternalApplication)
        For Each manifest In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.addin")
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
                    Console.WriteLine(className & ".OnStartup stopped: " & ex.GetType().FullName & ": " & ex.Message)
                    Console.WriteLine("  " & ex.StackTrace.Split(ControlChars.Lf)(0).Trim())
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

        For Each className In args.Skip(1)
            Run(className, uiapp)
        Next
        If args.Length > 1 Then
            doc.Save()
            Console.WriteLine("Saved " & doc.PathName)
        End If

        For Each xapp In started
            Try
                Console.WriteLine(xapp.GetType().FullName & ".OnShutdown: " & xapp.OnShutdown(uicapp).ToString())
            Catch ex As Exception
                Console.WriteLine(xapp.GetType().FullName & ".OnShutdown stopped: " & ex.GetType().FullName & ": " & ex.Message)
            End Try
        Next
        Return 0
    End Function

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
    Private Sub Run(className As String, uiapp As UIApplication)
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
        Try
            Dim command = DirectCast(Activator.CreateInstance(t), IExternalCommand)
            Dim result = command.Execute(New ExternalCommandData(uiapp), message, New ElementSet())
            Console.WriteLine(t.FullName & ": " & result.ToString() & If(message = "", "", " - " & message))
        Catch ex As Exception
            Console.WriteLine(t.FullName & " stopped: " & ex.GetType().FullName & ": " & ex.Message)
            Console.WriteLine("  " & ex.StackTrace.Split(ControlChars.Lf)(0).Trim())
        End Try
    End Sub

End Module
