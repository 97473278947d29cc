<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdUsedCat As Button
    Friend WithEvents cmdOpenMat As Button
    Friend WithEvents cbUpdMat As CheckBox
    Friend WithEvents cmdUsedMat As Button
    Friend WithEvents cbDet3 As CheckBox
    Friend WithEvents cbMatDel As CheckBox
    Friend WithEvents cbUpdCat As CheckBox
    Friend WithEvents cmdOpenCat As Button
    Friend WithEvents cmdInitReport As Button
    Friend WithEvents cbDetNull As CheckBox
    Friend WithEvents cmdEditCsv As Button
    Friend WithEvents cbSubdirectories As CheckBox
    Friend WithEvents cbDet2 As CheckBox
    Friend WithEvents cbDet1 As CheckBox
    Friend WithEvents cb3D As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tbDir As TextBox
    Friend WithEvents cmdDir As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents cmdAll As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents tb3dView As TextBox
    Friend WithEvents cmdCurrent As Button
    Friend WithEvents cmdOpenImports As Button
    Friend WithEvents gbAdvanced As GroupBox
    Friend WithEvents cmdANZRS As Button
    Friend WithEvents cbRename As CheckBox
    Friend WithEvents cmdCleanup As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdOpenPar As Button
    Friend WithEvents cmdUsedPar As Button
    Friend WithEvents cbUpdPar As CheckBox
    Friend WithEvents cbDet4 As CheckBox
    Friend WithEvents tbsharedParFile As TextBox
    Friend WithEvents cmdBrowsesharedParFile As Button
    Friend WithEvents cbCommonCats As CheckBox
    Friend WithEvents cmdTransPar As Button
    Friend WithEvents cmdTransMat As Button
    Friend WithEvents cmdTransCat As Button
    Friend WithEvents cmdOpensharedParFile As Button
    Friend WithEvents cmdTransText As Button
    Friend WithEvents cbUpdText As CheckBox
    Friend WithEvents cmdOpenText As Button
    Friend WithEvents cmdUsedText As Button
    Friend WithEvents cmdOpenRename As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents cbDisable As CheckBox
    Friend WithEvents cmdANZRScats As Button
    Friend WithEvents cmdTransNest As Button
    Friend WithEvents cbUpdNest As CheckBox
    Friend WithEvents cmdOpenNest As Button
    Friend WithEvents cmdUsedNest As Button
    Friend WithEvents cmdWarn As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents tbDirControl As TextBox
    Friend WithEvents cmdDirControl As Button
    Friend WithEvents cmdTransFilePars As Button
    Friend WithEvents cmdOpenFilePars As Button
    Friend WithEvents cmdUsedFilePars As Button
    Friend WithEvents cbUpdFilePars As CheckBox
    Friend WithEvents cmdManual As Button
    Friend WithEvents cbSaveNested As CheckBox
    Friend WithEvents cbExpert As CheckBox
    Friend WithEvents gbSimple As GroupBox
    Friend WithEvents cbRetainFileInfo As CheckBox
    Friend WithEvents cmdSortedSavefolder As Button
    Friend WithEvents tbSavefolder As TextBox
    Friend WithEvents cbSavedSort As CheckBox
    Friend WithEvents cbBuildTextName As CheckBox
    Friend WithEvents cmdTransFamPars As Button
    Friend WithEvents cmdOpenFamPars As Button
    Friend WithEvents cmdUsedFamPars As Button
    Friend WithEvents cbUpdFamPars As CheckBox
    Friend WithEvents gbFile As GroupBox
    Friend WithEvents cmdMaterialSeed As Button
    Friend WithEvents cmdViewSeed As Button
    Friend WithEvents cbSortByList As CheckBox
    Friend WithEvents cbSortAscending As CheckBox
    Friend WithEvents cbResolveNames As CheckBox
    Friend WithEvents cmdHarvestPars As Button
    Friend WithEvents cbRepText As CheckBox
    Friend WithEvents cmdOpenReplaceText As Button
    Friend WithEvents cbSelectFiles As CheckBox
    Friend WithEvents cmdSearch As Button
    Friend WithEvents cbImperial As CheckBox
    Friend WithEvents cbMetric As CheckBox
    Private fswExi As IO.FileSystemWatcher
    Private fswFix As IO.FileSystemWatcher
    Private watchedDirectory As String

End Class
