' Plain stand-in for the host's ribbon (Autodesk.Revit.UI), written from the plug-in's calls: tabs, panels,
' push and split buttons keep what the plug-in puts in them and list it back. Nothing is drawn.
' The ribbon belongs to the session's Application, so UIControlledApplication and UIApplication share it.
' Tabs refuse a name twice, and panels an unknown tab or a name twice, with InvalidOperationException,
' which the plug-in catches to fall back to the default tab ("Add-Ins", the one CreateRibbonPanel(name) uses).
'
' FOR A HOST PROGRAM: UIControlledApplication.GetRibbonTabNames lists the tabs; GetRibbonPanels(tab) their
' panels; RibbonPanel.GetItems their items; PulldownButton/SplitButton.GetItems the buttons inside; a
' PushButton's ClassName and AssemblyName name the command class that pressing it runs.
Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        Friend ReadOnly RibbonTabs As New List(Of KeyValuePair(Of String, List(Of UI.RibbonPanel))) From {
            New KeyValuePair(Of String, List(Of UI.RibbonPanel))(UI.RibbonPanel.DefaultTab, New List(Of UI.RibbonPanel))}

        Friend Function RibbonTab(name As String) As List(Of UI.RibbonPanel)
            Dim tab = RibbonTabs.FirstOrDefault(Function(t) t.Key = name)
            If tab.Value Is Nothing Then Throw New Exceptions.InvalidOperationException("There is no ribbon tab named " & name & ".")
            Return tab.Value
        End Function

        Friend Sub CreateRibbonTab(name As String)
            If RibbonTabs.Any(Function(t) t.Key = name) Then Throw New Exceptions.InvalidOperationException("The ribbon tab " & name & " exists already.")
            RibbonTabs.Add(New KeyValuePair(Of String, List(Of UI.RibbonPanel))(name, New List(Of UI.RibbonPanel)))
        End Sub

        Friend Function CreateRibbonPanel(tabName As String, panelName As String) As UI.RibbonPanel
            Dim panels = RibbonTab(tabName)
            If panels.Any(Function(p) p.Name = panelName) Then Throw New Exceptions.InvalidOperationException("The ribbon panel " & panelName & " exists already.")
            panels.Add(New UI.RibbonPanel(panelName))
            Return panels.Last()
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.UI

    Partial Public Class UIControlledApplication
        Public Sub CreateRibbonTab(tabName As String)
            App.CreateRibbonTab(tabName)
        End Sub

        Public Function CreateRibbonPanel(panelName As String) As RibbonPanel
            Return App.CreateRibbonPanel(RibbonPanel.DefaultTab, panelName)
        End Function

        Public Function CreateRibbonPanel(tabName As String, panelName As String) As RibbonPanel
            Return App.CreateRibbonPanel(tabName, panelName)
        End Function

        Public Function GetRibbonPanels() As List(Of RibbonPanel)
            Return GetRibbonPanels(RibbonPanel.DefaultTab)
        End Function

        Public Function GetRibbonPanels(tabName As String) As List(Of RibbonPanel)
            Return New List(Of RibbonPanel)(App.RibbonTab(tabName))
        End Function

        ' For a host program: the tabs in the order they were made, the default tab first.
        Public Function GetRibbonTabNames() As IList(Of String)
            Return App.RibbonTabs.Select(Function(t) t.Key).ToList()
        End Function
    End Class

    Partial Public Class UIApplication
        Public Function GetRibbonPanels(tabName As String) As List(Of RibbonPanel)
            Return New List(Of RibbonPanel)(Application.RibbonTab(tabName))
        End Function
    End Class

    ' What a push button is made from.
    Partial Public Class PushButtonData
        Public ReadOnly Property Name As String
        Public Property Text As String
        Public Property AssemblyName As String
        Public Property ClassName As String
        Public Property ToolTip As String = ""
        Public Property AvailabilityClassName As String = ""
        ' Images are kept untyped, so that only the callers' WPF code needs WPF.
        Friend ImageValue, LargeImageValue As Object

        Public Sub New(name As String, text As String, assemblyName As String, className As String)
            Me.Name = name
            Me.Text = text
            Me.AssemblyName = assemblyName
            Me.ClassName = className
        End Sub

        Public Property Image As System.Windows.Media.ImageSource
            Get
                Return DirectCast(ImageValue, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                ImageValue = value
            End Set
        End Property

        Public Property LargeImage As System.Windows.Media.ImageSource
            Get
                Return DirectCast(LargeImageValue, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                LargeImageValue = value
            End Set
        End Property
    End Class

    Partial Public Class SplitButtonData
        Public ReadOnly Property Name As String
        Public Property Text As String

        Public Sub New(name As String, text As String)
            Me.Name = name
            Me.Text = text
        End Sub
    End Class

    Partial Public Class RibbonPanel
        Friend Const DefaultTab As String = "Add-Ins"
        Private ReadOnly items As New List(Of RibbonItem)

        Public ReadOnly Property Name As String
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function AddItem(data As PushButtonData) As RibbonItem
            items.Add(New PushButton(data))
            Return items.Last()
        End Function

        Public Function AddItem(data As SplitButtonData) As RibbonItem
            items.Add(New SplitButton(data.Name, data.Text))
            Return items.Last()
        End Function

        ' The items added after this go into the panel's slide-out; the stand-in shows no panel, so it keeps none apart.
        Public Sub AddSlideOut()
        End Sub

        Public Function GetItems() As List(Of RibbonItem)
            Return New List(Of RibbonItem)(items)
        End Function
    End Class

    Partial Public Class RibbonItem
        Public ReadOnly Property Name As String
        Public Property ItemText As String
        Public Property ToolTip As String = ""
        Public Property LongDescription As String = ""
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True

        Friend Sub New(name As String, text As String)
            Me.Name = name
            ItemText = text
        End Sub
    End Class

    Partial Public Class RibbonButton
        Friend Sub New(name As String, text As String)
            MyBase.New(name, text)
        End Sub
    End Class

    Partial Public Class PushButton
        ' The command class that pressing the button runs, and the assembly that holds it.
        Public ReadOnly Property ClassName As String
        Public ReadOnly Property AssemblyName As String

        Friend Sub New(data As PushButtonData)
            MyBase.New(data.Name, data.Text)
            ClassName = data.ClassName
            AssemblyName = data.AssemblyName
            ToolTip = data.ToolTip
        End Sub
    End Class

    Partial Public Class PulldownButton
        Private ReadOnly buttons As New List(Of PushButton)

        Friend Sub New(name As String, text As String)
            MyBase.New(name, text)
        End Sub

        Public Overridable Function AddPushButton(data As PushButtonData) As PushButton
            buttons.Add(New PushButton(data))
            Return buttons.Last()
        End Function

        Public Function GetItems() As IList(Of PushButton)
            Return New List(Of PushButton)(buttons)
        End Function
    End Class

    ' A split button shows one of its buttons at a time: the first one added until another is chosen.
    Partial Public Class SplitButton
        Public Property CurrentButton As PushButton

        Friend Sub New(name As String, text As String)
            MyBase.New(name, text)
        End Sub

        Public Overrides Function AddPushButton(data As PushButtonData) As PushButton
            Dim b = MyBase.AddPushButton(data)
            If CurrentButton Is Nothing Then CurrentButton = b
            Return b
        End Function
    End Class

End Namespace
