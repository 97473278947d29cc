' Drives other applications' windows through UI Automation. A top-level window is found by a
' case-insensitive partial title match. Controls inside it are found by control type plus a
' partial name. Small action helpers then act on each found element through its automation
' patterns (invoke, value, toggle, selection, expand/collapse, focus). The usual order, as in
' sample, is: find the window once, look up each control under it, then hand that element to an
' action helper. UAgetZentaDexPulldown and samplepressButton chain these finders to reach the
' zentadex ribbon panel inside the Revit window's RibbonHostWindow pane.
Imports System.Windows.Automation

Public Class automationUtils
    
    Sub sample()
        ' do this once but save
        Dim ae = UAgetWindowbyName("form1")
        UAselectcomboItem(UAfindAutoElementbyName(ae, ControlType.ComboBox, "combobox1"), "susan")
        UAsetTab(UAfindAutoElementbyName(ae, ControlType.TabItem, "tabpage1"))
        UApressButton(UAfindAutoElementbyName(ae, ControlType.Button, "button2"))
        UAsetRadioButtonValue(UAfindAutoElementbyName(ae, ControlType.RadioButton, "RADIOBUTTON1"))
        UAsetCheckBoxValue(UAfindAutoElementbyName(ae, ControlType.CheckBox, "checkbox1"), False)
        UAsetTextBoxValue(UAfindAutoElementbyName(ae, ControlType.Edit, "textbox1"), "fred smith")
        UAselectListItem(UAfindAutoElementbyName(ae, ControlType.List, "listbox1"), "andy")
    End Sub
    ''' <summary>
    ''' Only moves keyboard focus to the element; no selection or toggle pattern is used, and
    ''' UAsetRadioButtonValue below does the same.
    ''' </summary>
    Public Shared Function UAsetTab(ByVal ae As AutomationElement)
        ae.SetFocus()
    End Function
    Public Shared Function UAsetRadioButtonValue(ByVal ae As AutomationElement)
        ae.SetFocus()
    End Function
    ''' <summary>
    ''' Writes the programmatic names of the element's supported patterns to the debug output, and
    ''' with extended=True also its supported properties, for inspecting a control.
    ''' </summary>
    Public Shared Function UAgetpatterns(ByVal ae As AutomationElement, Optional ByVal extended As Boolean = False) As System.Windows.Automation.AutomationPattern()
        Dim patterns = ae.GetSupportedPatterns
        For Each pattern In patterns
            Debug.Print(pattern.ProgrammaticName)
        Next
        If extended Then
            Dim properties = ae.GetSupportedProperties
            For Each Prop In properties
                Debug.Print(Prop.ProgrammaticName)
            Next
        End If
    End Function
    ''' <summary>
    ''' Takes the first List among the combo's direct children and collects that list's items whose
    ''' Name equals value exactly (the PropertyCondition is case-sensitive). It then expands the
    ''' drop-down and selects the first match through SelectionItemPattern. If that item lacks the
    ''' pattern, nothing is selected.
    ''' </summary>
    Public Shared Function UAselectcomboItem(ByVal ae As AutomationElement, ByVal value As String)
        Dim list = ae.FindFirst(TreeScope.Children _
              , New PropertyCondition(AutomationElement.ControlTypeProperty, ControlType.List))
        Dim condition = New PropertyCondition(AutomationElement.NameProperty, value)
        Dim items = list.FindAll(TreeScope.Children, condition)
        Dim expandCollapse = ae.GetCurrentPattern(ExpandCollapsePattern.Pattern)
        CType(expandCollapse, ExpandCollapsePattern).Expand()

        Dim item = items(0)
        Dim patObj As Object = Nothing
        If item.TryGetCurrentPattern(SelectionItemPattern.Pattern, patObj) Then
            CType(patObj, SelectionItemPattern).Select()
        End If
    End Function

    ''' <summary>
    ''' ValuePattern.SetValue replaces the whole text of the edit control rather than typing into
    ''' it.
    ''' </summary>
    Public Shared Function UAsetTextBoxValue(ByVal ae As AutomationElement, ByVal value As String)
        Dim edit = TryCast(ae.GetCurrentPattern(ValuePatternIdentifiers.Pattern), ValuePattern)
        edit.SetValue(value)
    End Function
    ''' <summary>
    ''' CBool maps ToggleState Off=0 to False, and both On and Indeterminate to True. Example:
    ''' value=False with state On gives isChecked=True, so Toggle runs once and the result is False
    ''' once the state reads Off. An element without TogglePattern returns False.
    ''' </summary>
    Public Shared Function UAsetCheckBoxValue(ByVal ae As AutomationElement, ByVal value As Boolean) As Object
        Dim togglePatternObj As Object = Nothing
        If ae.TryGetCurrentPattern(TogglePattern.Pattern, togglePatternObj) Then
            Dim togglePattern As TogglePattern = TryCast(togglePatternObj, TogglePattern)
            Dim isChecked As Boolean = CBool(togglePattern.Current.ToggleState)
            If value <> isChecked Then
                togglePattern.Toggle()
            End If
            Return (togglePattern.Current.ToggleState = ToggleState.[On])
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the first child whose cached Name matches, after giving it focus, or Nothing when
    ''' none match. By default the match is exact and case-sensitive; with wild=True it is a
    ''' case-insensitive substring test.
    ''' </summary>
    Public Shared Function UAselectListItem(ByVal ae As AutomationElement, ByVal value As String, Optional ByVal wild As Boolean = False) As AutomationElement
        ' select if exist by name. The ae here is probe the listcontrol.If using listop_elemet 
        ' you will need to reference this by name and a pain,
        ' so we expect a listcontrol

        Dim cr As System.Windows.Automation.CacheRequest = New CacheRequest

        ' Only Name is cached, so the loop reads child.Cached.Name and fetches every child's name
        ' in one request instead of one live call per child.
        cr.Add(AutomationElement.NameProperty)
        ' Children must be in the cache scope or CachedChildren is not populated; Element keeps
        ' the list control itself in the cache.
        cr.TreeScope = TreeScope.Element Or TreeScope.Children
        Dim aeControl As AutomationElement = ae.GetUpdatedCache(cr)
        For Each child As AutomationElement In aeControl.CachedChildren
            If wild = False Then
                If child.Cached.Name = value Then
                    child.SetFocus()
                    Return child
                End If
            ElseIf child.Cached.Name.ToLower.Contains(value.ToLower) Then
                ' Contains
                child.SetFocus()
                Return child
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every element of the given control type under autoMain, from all descendants by
    ''' default or from direct children only when multiLevelSearch is False. It returns the first,
    ''' in tree order, whose name contains partName ignoring case. For example, "button2" matches a
    ''' "Button20" found before "button2". When nothing matches, the function ends without an
    ''' explicit Return, so it yields Nothing.
    ''' </summary>
    Public Shared Function UAfindAutoElementbyName(ByVal autoMain As AutomationElement _
                , ByVal mycontrolType As ControlType, ByVal partName As String _
                , Optional ByVal multiLevelSearch As Boolean = True) As AutomationElement

        Dim condition = New PropertyCondition(AutomationElement.ControlTypeProperty, mycontrolType)
        Dim aeResults As AutomationElementCollection
        If multiLevelSearch Then
            aeResults = autoMain.FindAll(TreeScope.Descendants, condition)
        Else
            aeResults = autoMain.FindAll(TreeScope.Children, condition)
        End If

        ' Buttons must also support InvokePattern, so named elements that cannot be pressed are
        ' passed over.
        If mycontrolType.Equals(ControlType.Button) Then
            For Each btn As AutomationElement In aeResults
                Dim obj As System.Object
                If btn.TryGetCurrentPattern(InvokePattern.Pattern, obj) Then
                    If btn.Current.Name.ToLower.Contains(partName.ToLower) Then
                        Return btn
                    End If
                End If
            Next
            Return Nothing
        Else
            For i As Integer = 0 To aeResults.Count - 1 Step 1
                Dim ae = aeResults(i)
                If ae.Current.Name.ToLower.Contains(partName.ToLower) Then
                    Return ae
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns True after invoking the element, and False when it has no InvokePattern.
    ''' </summary>
    Public Shared Function UApressButton(ByVal btn As AutomationElement) As Boolean
        Dim obj As System.Object
        If btn.TryGetCurrentPattern(InvokePattern.Pattern, obj) Then
            TryCast(obj, InvokePattern).Invoke()
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Walks every element on the desktop, not just top-level windows, and needs the whole name to
    ''' match ignoring case; blank names are skipped.
    ''' </summary>
    Public Shared Function UAgetWindowbyNameNew(ByVal nameVal As String) As AutomationElement
        Dim aeAll = AutomationElement.RootElement.FindAll(TreeScope.Descendants, Condition.TrueCondition)
        ' put all to low and compare
        nameVal = nameVal.ToLower
        For Each ae As AutomationElement In aeAll
            Dim strtitle = ae.Current.Name.ToLower
            If Not String.IsNullOrWhiteSpace(strtitle) Then
                If strtitle.Equals(nameVal) Then
                    Return ae
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Each attempt is followed by a one-second sleep, even a successful one. With retries=2, a
    ''' missing window is tried three times (tryagain 1, 2, 3) and Nothing is returned after about
    ''' three seconds.
    ''' </summary>
    Public Shared Function UAgetWindowbyName(ByVal partName As String, Optional ByVal retries As Integer = 2) As AutomationElement
        Dim tryagain As Integer = 0
        Dim rtn As AutomationElement = Nothing
        Do While rtn Is Nothing
            rtn = UAgetWindowNameOrIDbyPartname(partName)
            tryagain = tryagain + 1
            System.Threading.Thread.Sleep(1000)
            If rtn Is Nothing AndAlso tryagain > retries Then
                Return Nothing
            End If
        Loop
        Return rtn
    End Function
    ''' <summary>
    ''' Searches only top-level windows (direct children of the desktop root) and returns the first
    ''' whose title contains partName ignoring case; untitled windows are skipped.
    ''' </summary>
    Public Shared Function UAgetWindowNameOrIDbyPartname(ByVal partName As String, Optional ByVal id As Boolean = False) As AutomationElement
        Dim aeAll = AutomationElement.RootElement.FindAll(TreeScope.Children, Condition.TrueCondition)
        For Each ae As AutomationElement In aeAll
            Dim strtitle = ae.Current.Name
            If Not String.IsNullOrWhiteSpace(strtitle) Then
                If strtitle.ToLower.Contains(partName.ToLower) Then
                    Return ae
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches against each process's main window title instead of automation elements. It returns
    ''' the process Id as text when id is True, otherwise the full title, or Nothing.
    ''' </summary>
    Public Shared Function UAgetWindowNameOrIDbyPartnameold(ByVal partName As String, Optional ByVal id As Boolean = False) As String
        For Each ps As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            Dim strtitle = ps.MainWindowTitle
            If strtitle.ToLower.Contains(partName.ToLower) Then
                If id Then
                    Return ps.Id.ToString
                Else
                    Return strtitle
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Each step after the window search looks only at direct children: a Pane named like
    ''' RibbonHostWindow, then a Custom named like zentadex, then a Custom whose name contains val.
    ''' </summary>
    Public Shared Function UAgetZentaDexPulldown(ByVal val As String) As AutomationElement
        Dim winMain = UAgetWindowbyName("revit", 2)
        ' most likely pane
        Dim wintop = UAfindAutoElementbyName(winMain, ControlType.Pane, "RibbonHostWindow", False)
        ' custom without a name ??
        Dim custZentaDex = UAfindAutoElementbyName(wintop, ControlType.Custom, "zentadex", False)
        Return UAfindAutoElementbyName(custZentaDex, ControlType.Custom, val, False)
    End Function

    ''' <summary>
    ''' Returns True only after a button is invoked. It returns False if the window, ribbon pane,
    ''' zentadex panel or an invokable button is not found, or after an error message.
    ''' </summary>
    Public Shared Function samplepressButton(ByVal winName As String, ByVal buttonName As String _
                , Optional ByVal fileName As String = Nothing, Optional ByVal fileNameId As String = Nothing) As Boolean
        ' to get winName type into run bix winName or process af (alt tab from revit) and open window spy from studio cmd prompt 
        ' to get listbox1 displayed. The first is a partial match. Could be improved to find exact
        Dim cond1 = New PropertyCondition(AutomationElement.ControlTypeProperty, ControlType.Window)
        ' Unlike the helpers above, the window name must match exactly, and the window is polled
        ' up to 50 times with no pause between tries.
        Dim cond2 = New PropertyCondition(AutomationElement.NameProperty, winName)
        Dim cond3 = New AndCondition(cond1, cond2)
        Dim ae As AutomationElement, ae1 As AutomationElement, aes As AutomationElementCollection
        Dim i As Integer = 0
        Do
            ' ae is partial match get full path or be explizit
            ae = AutomationElement.RootElement.FindFirst(TreeScope.Children, cond3)
            i = i + 1
        Loop While (ae Is Nothing) And i < 50
        If ae Is Nothing Then Return False
        Dim ribbonPane = UAfindAutoElementbyName(ae, ControlType.Pane, "RibbonHostWindow", True)
        If ribbonPane Is Nothing Then Return False
        ae1 = UAfindAutoElementbyName(ribbonPane, ControlType.Custom, "zentadex")
        If ae1 Is Nothing Then Return False
        Dim cond4 = New PropertyCondition(AutomationElement.NameProperty, buttonName)
        i = 0
        Do
            ' The exact-name search runs over the whole zentadex subtree, including the panel
            ' itself.
            aes = ae1.FindAll(TreeScope.Subtree, cond4)
            i = i + 1
            ' Stops once any element is found or after the 50th attempt; the sleep comes after the
            ' test, so at most 49 one-second waits occur.
            If Not ((aes.Count = 0) And i < 50) Then Exit Do
            System.Threading.Thread.Sleep(1000)
        Loop
        If Not aes Is Nothing Then
            Try
                ' When a file name is given, the control whose AutomationId is fileNameId anywhere
                ' in the window is filled before the button is pressed.
                If Not (fileName Is Nothing) Then
                    ' Collapses doubled backslashes, so "C:\\a\\b.rvt" becomes "C:\a\b.rvt".
                    fileName = fileName.Replace("\\", "\")
                    Dim cond6 = New PropertyCondition(AutomationElement.AutomationIdProperty, fileNameId)
                    Dim ustedfiletoopen As AutomationElement = ae.FindFirst(TreeScope.Descendants, cond6)
                    If (ustedfiletoopen IsNot Nothing) Then
                        TryCast(ustedfiletoopen.GetCurrentPattern(ValuePattern.Pattern), ValuePattern).SetValue(fileName)
                        ' if value not set here it wont load the corrrect filename
                    End If
                End If

                ' we may have several buttona with the same name so pick the first that matches
                For i = 0 To aes.Count - 1
                    Dim btn As InvokePattern
                    ' Matches that do not support InvokePattern throw here and are skipped, so the
                    ' first pressable match is used.
                    Try
                        btn = TryCast(aes(i).GetCurrentPattern(InvokePattern.Pattern), InvokePattern)
                    Catch ex As System.Exception
                        Continue For
                    End Try
                    btn.Invoke()
                    Return True
                Next
            Catch ex As ElementNotEnabledException
                ' Invoking a disabled button raises ElementNotEnabledException, which is reported
                ' and leads to the False return.
                MsgBox("not enabled")
            Catch ex As System.Exception
                MsgBox(ex.Message + ex.StackTrace)
            End Try
        End If
        Return False
    End Function

End Class
