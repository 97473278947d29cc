' Plain stand-in for the Windows shell's COM libraries Shell32 and SHDocVw, written from ZentaDex's
' calls only. ShellWindows lists the open shell (Explorer) windows; no desktop shell runs where
' this stand-in is used, so it lists none. A window's folder lists the entries of its directory.

Namespace Shell32

    Public Class FolderItem
        Public Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Path As String
    End Class

    Public Class FolderItems
        Implements IEnumerable

        Private ReadOnly mItems As New List(Of FolderItem)

        Public Sub New(items As IEnumerable(Of FolderItem))
            mItems.AddRange(items)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Function Item(index As Object) As FolderItem
            Return mItems(CInt(index))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class Folder
        Private ReadOnly mPath As String

        Public Sub New(path As String)
            mPath = path
        End Sub

        Public Function Items() As FolderItems
            Dim entries As New List(Of FolderItem)
            If IO.Directory.Exists(mPath) Then
                For Each p As String In IO.Directory.GetFileSystemEntries(mPath)
                    entries.Add(New FolderItem(p))
                Next
            End If
            Return New FolderItems(entries)
        End Function
    End Class

    Public Interface IShellFolderViewDual2
        ReadOnly Property Folder As Folder
    End Interface

End Namespace

Namespace SHDocVw

    ''' <summary>
    ''' One shell window: the program that shows it, its handle and, for a folder window, the view
    ''' of its folder.
    ''' </summary>
    Public Class InternetExplorer
        Implements Shell32.IShellFolderViewDual2

        Private ReadOnly mFolder As Shell32.Folder

        Public Sub New(fullName As String, hwnd As Integer, folderPath As String)
            Me.FullName = fullName
            Me.HWND = hwnd
            mFolder = New Shell32.Folder(folderPath)
        End Sub

        Public ReadOnly Property FullName As String
        Public ReadOnly Property HWND As Integer

        Public ReadOnly Property Document As Object
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Folder As Shell32.Folder Implements Shell32.IShellFolderViewDual2.Folder
            Get
                Return mFolder
            End Get
        End Property
    End Class

    Public Class ShellWindows
        Implements IEnumerable

        Private ReadOnly mWindows As New List(Of InternetExplorer)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mWindows.GetEnumerator()
        End Function
    End Class

End Namespace
