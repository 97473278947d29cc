' Defines a logging contract in which a factory returns an ILog per type, which records messages
' tagged with a StatusType severity.
Imports Microsoft.VisualBasic

Namespace Cylato.Blog.Common.Log
Public Interface ILog
    Sub Message(statusType As StatusType, message__1 As String)
End Interface

Public Interface ILogFactory
    Function Log([type] As System.Type) As ILog
End Interface

Public Enum StatusType
    Debug
    Config
    Info
    Warning
    [Error]
End Enum
End Namespace
