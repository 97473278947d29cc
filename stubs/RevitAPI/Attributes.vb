' Plain stand-in for the host API's command attributes (Autodesk.Revit.Attributes), written from the
' plug-in's calls: the attributes only record the mode that the plug-in's classes declare.
Namespace Autodesk.Revit.Attributes

    Public Enum TransactionMode
        Manual
        [ReadOnly]
    End Enum

    Public Enum RegenerationOption
        Manual
        Automatic
    End Enum

    Public Enum JournalingMode
        NoCommandData
        UsingCommandData
        NoForceCollaborate
    End Enum

    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute : Inherits Attribute
        Public ReadOnly Property Mode As TransactionMode
        Public Sub New(mode As TransactionMode)
            Me.Mode = mode
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class RegenerationAttribute : Inherits Attribute
        Public ReadOnly Property [Option] As RegenerationOption
        Public Sub New([option] As RegenerationOption)
            Me.[Option] = [option]
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class JournalingAttribute : Inherits Attribute
        Public ReadOnly Property Mode As JournalingMode
        Public Sub New(mode As JournalingMode)
            Me.Mode = mode
        End Sub
    End Class

End Namespace
