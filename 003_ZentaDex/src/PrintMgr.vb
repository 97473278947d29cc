Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' The printer side of View Printer: the printers installed on this computer and the one the
''' document's print manager uses.
''' </summary>
Public Class PrintMgr
    Implements IDisposable
    Private ReadOnly m_doc As Document

    Public Sub New(commandData As ExternalCommandData, doc As Document)
        m_doc = doc
        If m_doc Is Nothing AndAlso commandData IsNot Nothing Then m_doc = commandData.Application.ActiveUIDocument.Document
        If m_doc Is Nothing Then m_doc = MYactiveDoc.doc
    End Sub

    Public ReadOnly Property Document As Document
        Get
            Return m_doc
        End Get
    End Property

    ''' <summary>
    ''' The names of the installed printers, Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property InstalledPrinterNames As List(Of String)
        Get
            Dim names As New List(Of String)
            Try
                For Each p As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                    names.Add(p)
                Next
            Catch ex As Exception
            End Try
            If names.Count = 0 Then Return Nothing
            Return names
        End Get
    End Property

    ''' <summary>
    ''' The printer of the document's print manager; setting it selects that driver.
    ''' </summary>
    Public Property PrinterName As String
        Get
            Return m_doc.PrintManager.PrinterName
        End Get
        Set(value As String)
            Dim pm As PrintManager = m_doc.PrintManager
            pm.SelectNewPrintDriver(value)
            pm.Apply()
        End Set
    End Property

    Public Shared Sub MyMessageBox(ByVal text As String)
        MsgBox(text, MsgBoxStyle.OkOnly, "View Printer")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' The print setups of a print manager: the names saved in the document with "&lt;In-Session&gt;"
''' first, the one in use (setting SettingName makes that one current), and Save.
''' </summary>
Public Class PrintSTP
    Private ReadOnly m_pm As PrintManager
    Private ReadOnly m_doc As Document

    ''' <summary>
    ''' The setups are those of doc, else of the command's document, else the active one.
    ''' </summary>
    Public Sub New(pm As PrintManager, commandData As ExternalCommandData, doc As Document)
        m_pm = pm
        m_doc = doc
        If m_doc Is Nothing AndAlso commandData IsNot Nothing Then m_doc = commandData.Application.ActiveUIDocument.Document
        If m_doc Is Nothing Then m_doc = MYactiveDoc.doc
    End Sub

    Public ReadOnly Property PrintSettingNames As List(Of String)
        Get
            Dim names As New List(Of String) From {ConstData.InSessionName}
            For Each id As ElementId In m_doc.GetPrintSettingIds
                names.Add(m_doc.GetElement(id).Name)
            Next
            Return names
        End Get
    End Property

    Public Property SettingName As String
        Get
            Dim cur As Element = TryCast(m_pm.PrintSetup.CurrentPrintSetting, Element)
            If cur Is Nothing Then Return ConstData.InSessionName
            Return cur.Name
        End Get
        Set(value As String)
            If value = ConstData.InSessionName Then
                m_pm.PrintSetup.CurrentPrintSetting = m_pm.PrintSetup.InSession
                Exit Property
            End If
            For Each id As ElementId In m_doc.GetPrintSettingIds
                If m_doc.GetElement(id).Name = value Then
                    m_pm.PrintSetup.CurrentPrintSetting = m_doc.GetElement(id)
                    Exit Property
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Saves the current setup; False when the host refuses (as for an unchanged setup).
    ''' </summary>
    Public Function Save() As Boolean
        Try
            Return m_pm.PrintSetup.Save()
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
