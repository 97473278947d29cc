' Declares enums nested in Utils and a set of holder classes that each keep one Revit object (UI
' document, document, family document, application, command data, transaction or subtransaction)
' in a Shared field. Creating an instance or setting its value property overwrites that one field,
' so every instance of a holder sees the latest value, and other code reads the field directly, as
' makeSect does with MYactiveDoc.doc and MYactiveApp.app. MYactiveDoc's setter alone does more
' than assign: it runs initTrans(True) after storing the document.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports ZentaDex.Utils
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports System.Runtime.CompilerServices


Partial Public Class Utils

    ''' <summary>
    ''' The values are explicit and not contiguous (5, 7, 8 and 9 are unused) and include negatives,
    ''' so a stored number maps back only to these exact values.
    ''' </summary>
    Enum licenseLevel
        [Minimal] = -1
        None = 0
        User = 1
        WorkShared = 2
        Leader = 3
        HotF = 4
        MelrolinVP = 6
        Trial = 10
        RequestFileExists = -2
        TimeTrack = -20

    End Enum

    ''' <summary>
    ''' NotImplemented is 0, so an uninitialised variable of this type reads as NotImplemented.
    ''' </summary>
    Enum monitorState
        NotImplemented = 0
        InActive = 1
        Active = 2
    End Enum

    ''' <summary>
    ''' isNotAFile is 0 and therefore the default; the numbers do not follow declaration order, so
    ''' any stored or compared value must use these exact numbers.
    ''' </summary>
    Enum fileMatch
        isAFile = 1
        isNotAFile = 0
        isPossiblyAFile = 2
        isADirectory = 3
    End Enum

#If False Then ' duplicate of Utils.includeImportedCategories in Utils.GetAllElements.vb (built there)
    Enum includeImportedCategories
        Dont_test_Imported_Categories
        Exclude_Imported_Categories
        Must_Be_Imported_Category
    End Enum
#End If

    ''' <summary>
    ''' Horizontal is 0, so an unset tagRot reads as Horizontal.
    ''' </summary>
    Enum tagRot
        Horizontal = 0
        Vertical = 1
        Free = 2
    End Enum

End Class

''' <summary>
''' The field is Shared, so the constructor and the setter overwrite one process-wide value; any
''' instance, or MYactiveUIDoc.uidoc itself, returns the last one stored, and Nothing until one is.
''' </summary>
Public Class MYactiveUIDoc
    Public Shared uidoc As UIDocument

    Public Sub New(uidocIn As UIDocument)
        uidoc = uidocIn
    End Sub

    Public Property value As UIDocument
        Get
            Return uidoc
        End Get
        Set(value As UIDocument)
            uidoc = value
        End Set
    End Property
End Class

Public Class MYactiveFam
    Public Shared famDoc As Document

    Public Sub New(docIn As Document)
        famDoc = docIn
    End Sub

    Public Property value As Document
        Get
            Return famDoc
        End Get
        Set(value As Document)
            famDoc = value
        End Set
    End Property
End Class

Public Class MYactiveDoc
    Public Shared doc As Document

    Public Sub New(docIn As Document)
        doc = docIn
    End Sub

    Public Property value As Document
        Get
            Return doc
        End Get
        Set(value As Document)
            doc = value
            ' The document is stored before initTrans runs, so anything it reads from
            ' MYactiveDoc.doc already sees the new one; the constructor only assigns, so the two
            ' ways of setting doc are not equivalent.
            initTrans(True)
        End Set
    End Property

End Class

Public Class MYactiveControlledUIApp
    Public Shared uiapp As UIControlledApplication

    Public Sub New(appIn As UIControlledApplication)
        uiapp = appIn
    End Sub

    Public Property value As UIControlledApplication
        Get
            Return uiapp
        End Get
        Set(value As UIControlledApplication)
            uiapp = value
        End Set
    End Property
End Class

Public Class MYactiveApp
    Public Shared app As Application

    Public Sub New(appIn As Application)
        app = appIn
    End Sub

    Public Property value As Application
        Get
            Return app
        End Get
        Set(value As Application)
            app = value
        End Set
    End Property
End Class

Public Class MYactiveControlledApp
    Public Shared app As ControlledApplication

    Public Sub New(appIn As ControlledApplication)
        app = appIn
    End Sub

    Public Property value As ControlledApplication
        Get
            Return app
        End Get
        Set(value As ControlledApplication)
            app = value
        End Set
    End Property
End Class

Public Class MYactiveCommandData
    Public Shared commdata As ExternalCommandData
    Public Sub New(comIn As ExternalCommandData)
        commdata = comIn
    End Sub

    Public Property value As ExternalCommandData
        Get
            Return commdata
        End Get
        Set(value As ExternalCommandData)
            commdata = value
        End Set
    End Property
End Class


''' <summary>
''' As with the other holders, a single Shared Transaction is kept, so a newer assignment replaces
''' the one held for every caller.
''' </summary>
Public Class MYactiveTrans
    Public Shared trans As Transaction
    Public Sub New(transIn As Transaction)
        trans = transIn
    End Sub

    Public Property value As Transaction
        Get
            Return trans
        End Get
        Set(value As Transaction)
            trans = value
        End Set
    End Property
End Class
Public Class MYactiveSubTrans
    Public Shared subtrans As SubTransaction
    Public Sub New(transIn As SubTransaction)
        subtrans = transIn
    End Sub

    Public Property value As SubTransaction
        Get
            Return subtrans
        End Get
        Set(value As SubTransaction)
            subtrans = value
        End Set
    End Property
End Class
