' Keeps a DataGridView growing with its form. The constructor records the starting sizes of the
' form, the grid and the grid's GroupBox parent if there is one, plus the positions of controls to
' move down. Each form Resize sets these from the recorded values plus the form's change in size,
' so changes never add up. Width stays fixed when heightOnly is set, and the grid goes to
' myFitColumns when fillDGV is true.
Imports System.Windows.Forms

Public Class growForm

#Region "Global variables"
    Dim fHeight As Double
    Dim fWidth As Double
    Dim dgwidth As Double
    Dim dgHeight As Double
    Dim dgLoc As Drawing.Point
    Dim grpWidth As Double
    Dim grpHeight As Double
    Dim diffH As Double
    Dim diffw As Double
    Dim mHeightOnly As Boolean = False

    Dim WithEvents thisFrm As Form
    Dim thisSDG As DataGridView
    Dim thisGrp As GroupBox
    Dim parent As Control

    ''' <summary>
    ''' Starting location of each control in controls, matched by index.
    ''' </summary>
    Dim controlLocs As New List(Of Drawing.Point)
    Dim controls As New List(Of Control)
    Dim fillCols As Boolean
#End Region

    ''' <summary>
    ''' Call while the form is at its designed size, since every later resize is measured from these
    ''' values.
    ''' </summary>
    Public Sub New(ByRef frm As Form, dg As DataGridView,
                   Optional heightOnly As Boolean = False,
                   Optional mvVert As List(Of Control) = Nothing,
                   Optional fillDGV As Boolean = True)
        'initialize with form and dg
        Me.fHeight = frm.Height
        Me.fWidth = frm.Width

        Me.dgwidth = dg.Width
        Me.dgHeight = dg.Height

        Me.mHeightOnly = heightOnly

        Me.diffw = fWidth - dgwidth
        Me.diffH = fHeight - dgHeight

        Me.thisFrm = frm
        Me.thisSDG = dg
        Me.parent = thisSDG.Parent
        Me.dgLoc = dg.Location
        ' When the grid sits in a GroupBox, the box is resized with it.
        Me.thisGrp = TryCast(parent, GroupBox)

        If thisGrp IsNot Nothing Then
            Me.grpHeight = thisGrp.Height
            Me.grpWidth = thisGrp.Width
        End If

        If mvVert IsNot Nothing Then
            If mvVert.Count > 0 Then
                controls = mvVert
                For Each c In mvVert
                    controlLocs.Add(c.Location)
                Next
            End If
        End If

        fillCols = fillDGV

    End Sub

    Private Sub thisFrm_Resize(sender As Object, e As EventArgs) Handles thisFrm.Resize
        ' For example, a form 600 high resized to 700 gives hDiff 100, so a 400-high grid becomes
        ' 500.
        Dim wDiff As Double = thisFrm.Width - fWidth
        Dim hDiff As Double = thisFrm.Height - fHeight


        If mHeightOnly = False Then
            thisSDG.Width = dgwidth + wDiff
        End If

        thisSDG.Height = dgHeight + hDiff
        thisSDG.Location = dgLoc

        If thisGrp IsNot Nothing Then
            If mHeightOnly = False Then
                thisGrp.Width = grpWidth + wDiff
            End If
            thisGrp.Height = grpHeight + hDiff
        End If

        If controls IsNot Nothing Then
            If controls.Count > 0 Then
                For i = 0 To controls.Count - 1
                    Dim myC = controls.ElementAt(i)
                    Dim myPt = controlLocs.ElementAt(i)
                    ' Only Y changes, so these controls move down by exactly the grid's height
                    ' gain.
                    myC.Location = New Drawing.Point(myPt.X, myPt.Y + hDiff)
                Next i
            End If
        End If

        If fillCols = True Then
            myFitColumns(thisSDG)
        End If

    End Sub
End Class
