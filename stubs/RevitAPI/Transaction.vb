' Plain stand-in for the host API's Transaction, SubTransaction and TransactionGroup, written from the
' plug-in's calls. Each takes a snapshot of its document when it starts (Document.TakeSnapshot); RollBack
' restores it, Commit/Assimilate keep the changes (a commit that leaves an error restores it too). HasStarted answers whether it is running now. A committed Transaction adds a line to the session's journal.
Namespace Autodesk.Revit.DB

    Public Enum TransactionStatus
        Uninitialized
        Started
        RolledBack
        Committed
        Pending
        [Error]
    End Enum

    ' What the three kinds share.
    Public MustInherit Class TransactionBase
        Implements IDisposable
        Friend ReadOnly Doc As Document
        Friend NameValue As String
        Friend Status As TransactionStatus = TransactionStatus.Uninitialized
        Private snapshot As Document.Snapshot

        Friend Sub New(doc As Document, name As String)
            Me.Doc = doc
            NameValue = name
        End Sub

        Friend Overridable ReadOnly Property Opens As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Here Start only checks that the transaction is not already running. The host also throws
        ''' when a transaction has no name, or when a Transaction starts while another is open in
        ''' the document.
        ''' </summary>
        Public Function Start() As TransactionStatus
            If Status = TransactionStatus.Started Then Throw New InvalidOperationException("The transaction has already started.")
            snapshot = Doc.TakeSnapshot()
            Status = TransactionStatus.Started
            If Opens Then Doc.OpenTransactions += 1
            Return Status
        End Function

        Public Function Start(name As String) As TransactionStatus
            NameValue = name
            Return Start()
        End Function

        Public Function Commit() As TransactionStatus
            ' When the transaction is not running, Commit here (and RollBack below) just returns
            ' the current status, where the host throws an InvalidOperationException.
            If Status <> TransactionStatus.Started Then Return Status
            Finish(TransactionStatus.Committed)
            Doc.Modified = True
            If TypeOf Me Is Transaction AndAlso Status = TransactionStatus.Committed Then Doc.Application?.Record("Transaction committed: " & NameValue)
            Return Status
        End Function

        Public Function RollBack() As TransactionStatus
            If Status <> TransactionStatus.Started Then Return Status
            Doc.Restore(snapshot)
            Finish(TransactionStatus.RolledBack)
            Return Status
        End Function

        Private Sub Finish(s As TransactionStatus)
            If TypeOf Me Is Transaction AndAlso Not Doc.EndTransaction(snapshot, s = TransactionStatus.Committed) AndAlso s = TransactionStatus.Committed Then
                Doc.Restore(snapshot)
                s = TransactionStatus.RolledBack
            End If
            Status = s
            snapshot = Nothing
            If Opens Then Doc.OpenTransactions -= 1
        End Sub

        Public Function GetStatus() As TransactionStatus
            Return Status
        End Function

        Public Function HasStarted() As Boolean
            Return Status = TransactionStatus.Started
        End Function

        Public Function HasEnded() As Boolean
            Return Status = TransactionStatus.Committed OrElse Status = TransactionStatus.RolledBack
        End Function

        ' An unfinished transaction is rolled back when it is disposed.
        Public Sub Dispose() Implements IDisposable.Dispose
            If Status = TransactionStatus.Started Then RollBack()
        End Sub
    End Class

    Partial Public Class Transaction : Inherits TransactionBase
        Public Sub New(doc As Document)
            MyBase.New(doc, "")
        End Sub

        Public Sub New(doc As Document, name As String)
            MyBase.New(doc, name)
        End Sub

        Public Function GetName() As String
            Return NameValue
        End Function

        Public Sub SetName(name As String)
            NameValue = name
        End Sub
    End Class

    Partial Public Class SubTransaction : Inherits TransactionBase
        Public Sub New(doc As Document)
            MyBase.New(doc, "")
        End Sub
    End Class

    Partial Public Class TransactionGroup : Inherits TransactionBase
        Public Sub New(doc As Document)
            MyBase.New(doc, "")
        End Sub

        Public Sub New(doc As Document, name As String)
            MyBase.New(doc, name)
        End Sub

        Friend Overrides ReadOnly Property Opens As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Here Assimilate is a plain Commit; the host also merges the group's transactions into
        ''' one undo entry.
        ''' </summary>
        Public Function Assimilate() As TransactionStatus
            Return Commit()
        End Function

        Public Function GetName() As String
            Return NameValue
        End Function

        Public Sub SetName(name As String)
            NameValue = name
        End Sub
    End Class

End Namespace
