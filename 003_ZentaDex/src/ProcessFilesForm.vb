Imports System.IO
Imports System.Threading

Partial Public Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

    'declared here so that the onchange watchers can check that it is the same directory currently selected

    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.Demand, name:="FullTrust")>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Add any initialization after the InitializeComponent() call.
        setvars(False, "New")
        ' try to set whether windows should be enabled
        cbDisable_CheckedChanged(Nothing, Nothing)

        'Revit version specific 2016 onwards only
        If CInt(Command.RevitVersion) < 15 Then
            ' Only visibility changes here; the checked state stays as setvars left it.
            cbSortAscending.Visible = False
            cbSortByList.Visible = False
        End If

        ' VB And evaluates both sides. createWatchers checks these conditions again and also skips
        ' a folder that is already watched.
        If Directory.Exists(tbDirControl.Text) And Not cbExpert.Checked Then
            createWatchers()
        End If

    End Sub

    Private Function createWatchers() As Boolean
        'watches changes to files in the nwc local temp folder and if files are created/changed/deleted set the busy status on a separate thread
        If Directory.Exists(tbDirControl.Text) And
            Not cbExpert.Checked And Not watchedDirectory = tbDirControl.Text Then

            ' This detaches the handlers of any earlier pair so they stop calling into this form
            ' before new watchers are created.
            Call removeWatchers()
            fswExi = New FileSystemWatcher()

            'watch the myFiles
            fswExi.Filter = "exi*.*"
            ' Setting Path to a folder that does not exist throws, which is why Directory.Exists
            ' is checked first.
            fswExi.Path = tbDirControl.Text

            ' Add event handlers.
            AddHandler fswExi.Changed, AddressOf fileChange
            AddHandler fswExi.Created, AddressOf fileChange
            AddHandler fswExi.Deleted, AddressOf fileChange
            ' Renamed passes RenamedEventArgs, so it needs its own handler, OnRenamed.
            AddHandler fswExi.Renamed, AddressOf OnRenamed

            fswFix = New FileSystemWatcher()
            'watch the myFiles
            fswFix.Filter = "fix*.*"
            fswFix.Path = tbDirControl.Text

            ' Add event handlers.
            AddHandler fswFix.Changed, AddressOf fileChange
            AddHandler fswFix.Created, AddressOf fileChange
            AddHandler fswFix.Deleted, AddressOf fileChange
            AddHandler fswFix.Renamed, AddressOf OnRenamed

            ' Recording the folder makes a later call with the same folder do nothing, so the
            ' watchers are not rebuilt.
            watchedDirectory = tbDirControl.Text

            ' New watchers raise no events until EnableRaisingEvents is set, so nothing is
            ' reported before this call.
            Call enablers(True)

        End If

    End Function

    Private Function removeWatchers() As Boolean

        If Not fswExi Is Nothing Then
            ' Remove event handlers.
            RemoveHandler fswExi.Changed, AddressOf fileChange
            RemoveHandler fswExi.Created, AddressOf fileChange
            RemoveHandler fswExi.Deleted, AddressOf fileChange
            RemoveHandler fswExi.Renamed, AddressOf OnRenamed
        End If

        If Not fswFix Is Nothing Then
            ' Remove event handlers.
            RemoveHandler fswFix.Changed, AddressOf fileChange
            RemoveHandler fswFix.Created, AddressOf fileChange
            RemoveHandler fswFix.Deleted, AddressOf fileChange
            RemoveHandler fswFix.Renamed, AddressOf OnRenamed
        End If

    End Function

    Private Function enablers(ByVal enable As Boolean) As Boolean

        If Not fswExi Is Nothing Then
            If enable Then
                fswExi.EnableRaisingEvents = True
                ' fswFix is not checked for Nothing here; createWatchers always sets it together
                ' with fswExi.
                fswFix.EnableRaisingEvents = True
            Else
                fswExi.EnableRaisingEvents = False
                fswFix.EnableRaisingEvents = False
            End If
        End If

    End Function

    Private Sub fileChange(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If Not fswExi Is Nothing Then
            ' Events are switched off for both watchers, not just the one that raised this event.
            enablers(False)

            ' FileSystemWatcher raises events on a thread-pool thread, so the button refresh gets
            ' its own thread. Start returns without waiting, so raising is switched back on while
            ' enButtons may still be running.
            Dim th As Thread = New Thread( _
                Sub()
                    enButtons("")
                End Sub)
            th.Start()
            enablers(True)
        End If
    End Sub

    Private Sub OnRenamed(source As Object, e As RenamedEventArgs)
        enablers(False)
        Dim th As Thread = New Thread( _
            Sub()
                enButtons("")
            End Sub)
        th.Start()
        enablers(True)
    End Sub

End Class
