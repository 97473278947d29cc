' Adds two Revit plan-view dimensioning commands and the settings form behind them. Each command
' stores the application and active document in shared fields and calls myDocInit. It then checks
' that the active view's direction is close to the Z axis, runs a dims routine only in that case,
' and clears Command.batchMode. The form loads its controls from the "TruDim" settings profile
' when it is built and saves them when it closes. After each load or save, getDimData reads the
' stored values into a myDimsClass and caches it in the shared dimSettings field.
#Region "Imports"
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
#End Region


<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class dimsAlongWall
  Implements IExternalCommand

#Region "Class data"
  ''' <summary>
  ''' Shared fields are overwritten on every run, so they hold only the latest invocation's
  ''' application and document.
  ''' </summary>
  Public Shared mdoc As UIDocument
  Public Shared app As Autodesk.Revit.ApplicationServices.Application
  Public Shared commandData As ExternalCommandData
#End Region


#Region "Execute"
  Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
    app = commandData.Application.Application
    mdoc = commandData.Application.ActiveUIDocument

    myDocInit(commandData)


    ' Only a view whose direction lies within a 0.001 tolerance of BasisZ is treated as a plan;
    ' any other view gets the message and no dimensions.
    If mdoc.ActiveView.ViewDirection.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1.0) Then
      dims.mainDimAlongWalls(mdoc)
    Else
      MsgBox("This command only works in plan views.")

    End If

    ' Reset on both branches, so a later command starts with batch mode off.
    Command.batchMode = False

    Return Result.Succeeded
  End Function


#End Region

End Class     ' Command

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class dimsCrossingWalls
  Implements IExternalCommand

#Region "Class data"
  Public Shared mdoc As UIDocument
  Public Shared app As Autodesk.Revit.ApplicationServices.Application
  Public Shared commandData As ExternalCommandData
#End Region


#Region "Execute"
  Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
    app = commandData.Application.Application
    mdoc = commandData.Application.ActiveUIDocument
    myDocInit(commandData)

    ' Same plan-view test as the along-wall command, but this one dispatches to the across-walls
    ' routine.
    If mdoc.ActiveView.ViewDirection.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1.0) Then
      dims.mainDimAcrossWallsPlan(mdoc)
    Else

      MsgBox("This command only works in plan views.")

    End If
    Command.batchMode = False

    Return Result.Succeeded
  End Function

#End Region

End Class     ' Command

#Region "Dims supporting classes"
Public Class dimSettingsForm

  ''' <summary>
  ''' Closing passes True to setvars, the opposite direction from the constructor's False, so the
  ''' control values are written back to the profile.
  ''' </summary>
  Private Sub ME_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    setvars(True)
    getsetForm(Me, True, setFormLocationType.resizeFormOnly, False, False, False, "", False, Nothing)
  End Sub

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    HelpProvider1.HelpNamespace = Command.arHelpFile
    setvars(False)


  End Sub
  ''' <summary>
  ''' Refreshed by getDimData, which setvars calls at its end, so it reflects the last load or save.
  ''' </summary>
  Public Shared dimSettings As myDimsClass

  Public Sub setvars(mode As Boolean)

    Dim d As DimensionType
    ' The style list is filled only when empty, so repeated setvars calls do not add duplicate
    ' entries.
    If lbDimStyle.Items.Count = 0 Then
      For Each d In getDimStyles(DimensionStyleType.Linear, Nothing, Nothing)
        ' Types whose Name equals their FamilyName are left out of the list.
        If Not d.Name.Equals(d.FamilyName) Then
          lbDimStyle.Items.Add(d.Name)
        End If
      Next
      If lbDimStyle.Items.Count > 0 Then
        lbDimStyle.SelectedIndex = 0
      End If
    End If

    Dim settingsProfile As String = "TruDim"
    ' Each call pairs a control with a key in the "TruDim" profile, and mode picks whether the
    ' control is read from or written to the store.
    getSetStrVar(settingsProfile, tbSpacing.Text, "Spacing", mode, "0.016", True, Nothing)
    getSetStrVar(settingsProfile, cbGrids.Checked, "Grids", mode, False, False, Nothing)
    getSetStrVar(settingsProfile, cbOpenings.Checked, "Grid", mode, False, False, Nothing)
    getSetStrVar(settingsProfile, cbOverall.Checked, "Overall", mode, True, False, Nothing)
    getSetStrVar(settingsProfile, lbDimStyle.Text, "DimStyle", mode, "", False, lbDimStyle)


    ' This box is forced off on every call and is never persisted.
    cbAllWallLayers.Checked = False

    getSetStrVar(settingsProfile, cbOffsetDims.Checked, "OffsetDimensions", mode, False, False, Nothing)
    getSetStrVar(settingsProfile, cbShiftUp.Checked, "OffsetUp", mode, False, False, Nothing)
    getSetStrVar(settingsProfile, cbLeaders.Checked, "Leaders", mode, True, False, Nothing)
    getSetStrVar(settingsProfile, cbCore.Checked, "CoreFaces", mode, False, False, Nothing)
    ' On this version the offset, leader, wall-layer and shift options are unchecked and hidden,
    ' and getDimData clears the same values.
    If Command.RevitVersion = "15" Then
      cbOffsetDims.Checked = False
      cbLeaders.Checked = False
      cbAllWallLayers.Checked = False
      cbShiftUp.Checked = False
      cbOffsetDims.Visible = False
      cbLeaders.Visible = False
      cbAllWallLayers.Visible = False
      cbShiftUp.Visible = False

    End If


    setComboWidth(lbDimStyle)

    getDimData()

  End Sub

  Public Shared Function getDimData() As myDimsClass
    Dim settingsProfile As String = "TruDim"
    Dim x As New myDimsClass
    Dim y As String = Nothing
    getSetStrVar(settingsProfile, y, "Spacing", False, "0.016", True, Nothing)

    ' A numeric string such as "0.016" is assigned as it is; any other text goes through
    ' feetToDecimalFeet first.
    If IsNumeric(y) Then
      x.Seperation = y
    Else
      x.Seperation = feetToDecimalFeet(y)

    End If
    getSetStrVar(settingsProfile, x.Grids, "Grids", False, False, False, Nothing)
    getSetStrVar(settingsProfile, x.Openings, "Grid", False, False, False, Nothing)
    getSetStrVar(settingsProfile, x.OverallDim, "Overall", False, True, False, Nothing)
    getSetStrVar(settingsProfile, x.DimStyle, "DimStyle", False, "", False, Nothing)
    ' Always false here, matching the form's forced checkbox.
    x.AllWallLayers = False


    getSetStrVar(settingsProfile, x.OffsetSmallDimensions, "OffsetDimensions", False, False, False, Nothing)
    getSetStrVar(settingsProfile, x.minimumOffsetUp, "OffsetUp", False, False, False, Nothing)
    getSetStrVar(settingsProfile, x.Leaders, "Leaders", False, True, False, Nothing)
    getSetStrVar(settingsProfile, x.CoreFaces, "CoreFaces", False, False, False, Nothing)


    If Command.RevitVersion = "15" Then
      x.OffsetSmallDimensions = False
      x.Leaders = False
      x.AllWallLayers = False
      x.minimumOffsetUp = False

    End If

    ' Every read replaces the shared cache, so callers of either dimSettings or the return value
    ' see the same instance.
    dimSettings = x
    Return x
  End Function

  ''' <summary>
  ''' On show, the stored form layout is applied to both the form and its controls, while closing
  ''' saves only the form's size.
  ''' </summary>
  Private Sub RoomDataForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    getsetForm(Me, False, setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)
  End Sub
End Class
#End Region
