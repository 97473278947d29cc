' Declares part of a Windows Forms dialog class, holding the fields for its text boxes, check
' boxes, combo boxes, labels, buttons and menu items, plus two shared lists of strings and two
' private integers. The control fields use WithEvents, so handler methods in any part of this
' partial class can bind to their events through Handles clauses.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Document
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit
Imports Autodesk.Revit.DB.Mechanical
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Serializable()> _
Partial Public Class RoomDataForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so one list is common to every instance of the form and reachable without an
    ''' instance; it stays Nothing until assigned, so readers must allow for that.
    ''' </summary>
    Public Shared tagCatsElev As List(Of String)
    Public Shared tagCatsPlan As List(Of String)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Reassigning a WithEvents field detaches Handles-bound handlers from the old control and
    ''' attaches them to the new one.
    ''' </summary>
    Friend WithEvents tbPlanNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbPlanShtNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbElevNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbElevShtNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tb3DNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbSchedNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbSheetNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbPlanShtName As System.Windows.Forms.TextBox
    Friend WithEvents tb3DFloorSkew As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cbShtNameInc As System.Windows.Forms.CheckBox
    Friend WithEvents cbIncLinks As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRCPShtName As System.Windows.Forms.Button
    Friend WithEvents cmdRCPName As System.Windows.Forms.Button
    Friend WithEvents tbRCPName As System.Windows.Forms.TextBox
    Friend WithEvents tbRCPShtNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbRCPNameDD As System.Windows.Forms.TextBox
    Friend WithEvents tbRCPShtName As System.Windows.Forms.TextBox
    Friend WithEvents combo3DLineStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cbMulti3DSame As System.Windows.Forms.CheckBox
    Friend WithEvents lb3DTemplate2 As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Declared as a TextBox despite its prefix, so its value arrives as text and must be parsed
    ''' before any numeric use.
    ''' </summary>
    Friend WithEvents cbMinLength As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cbMultiElev As System.Windows.Forms.CheckBox
    Friend WithEvents cbProjOrigin As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Menu items expose Click events like buttons, so they bind the same way.
    ''' </summary>
    Friend WithEvents DeleteViews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RoomMass As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomToRoom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DumpViews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenViewsWild As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DumpViewsWild As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteRoomsWild As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Integer fields start at zero until the class assigns them.
    ''' </summary>
    Private dgvWidthDiff As Integer
    Private dgvHeightDiff As Integer

End Class
