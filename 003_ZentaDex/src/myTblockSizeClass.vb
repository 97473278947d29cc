Imports Autodesk.Revit.DB

''' <summary>
''' Plain holder for one titleblock's sheet corner, clear area and borders. Setters take any value
''' without checks, so callers must supply the sign conventions noted on each field.
''' </summary>
Public Class myTblockSizeClass
  'Represents the sheet size loaded from the spreadsheet of titleblock sizes
  Private _topLeftSheetCorner As XYZ
  Private m_XClear As Double 'Ignoring the Revit origin originally designated,from the top left of the *sheet* to origin of the desired clear part of the titleblock +17-18mm or so in, should be negative
  Private m_YClear As Double 'ignoring the Revit origin originally desiginated, from the top left of the sheet to the origin of the desired clear part of the titelblock, should be negative
  Private m_XBorder As Double 'The tiny white border that is *on* the sheet but still won't place there, so we need to add this to the origin point to find the placement point.
  Private m_YBorder As Double 'The tiny white border that is *on* the sheet but still won't place there, so we need to add this to the origin point to find the placement point.
  Private m_Width As Double 'clear width of the interior window or blockout, for placing graphics on sheets. not checked for the tiny offset (2-3mm) along the side of sheet.
  Private m_Height As Double 'clear Height of the interior window or blockout, for placing graphics on sheets. not checked for the tiny offset (2-3mm) along the side of sheet.
  Private m_FamilySymbol As FamilySymbol

  Public Sub New()
    ' New XYZ is (0,0,0), so until a real corner is set, topLeftPlacementCorner gives just
    ' (XBorder, -YBorder, 0).
    Me.topLeftSheetCorner = New XYZ 'the top left of the sheet. 0,0 is the bottom left. when placing on a workplane, always subtract the Y
  End Sub


  Public Property topLeftSheetCorner As XYZ
    Set(value As XYZ)
      Me._topLeftSheetCorner = value
    End Set
    Get
      Return Me._topLeftSheetCorner
    End Get
  End Property

  ''' <summary>
  ''' Worked out on every read, so later changes to the corner or borders show at once. A Nothing
  ''' corner makes the read throw.
  ''' </summary>
  Public ReadOnly Property topLeftPlacementCorner As XYZ
    Get
      ' Sheet Y grows upward from the bottom left, so stepping into the sheet subtracts YBorder.
      ' Example: corner (0, 0.9), borders 0.01 and 0.01 give (0.01, 0.89).
      topLeftPlacementCorner = topLeftSheetCorner.Add(New XYZ(Me.XBorder, -Me.YBorder, 0))
    End Get
  End Property

  Public Property FamilySymbol As FamilySymbol
    Set(value As FamilySymbol)
      Me.m_FamilySymbol = value
    End Set
    Get
      Return Me.m_FamilySymbol
    End Get
  End Property
  Public Property Width As Double
    Set(value As Double)
      Me.m_Width = value
    End Set
    Get
      Return Me.m_Width
    End Get
  End Property
  Public Property Height As Double
    Set(value As Double)
      Me.m_Height = value
    End Set
    Get
      Return Me.m_Height
    End Get
  End Property
  Public Property XClear As Double
    Set(value As Double)
      Me.m_XClear = value
    End Set
    Get
      Return Me.m_XClear
    End Get
  End Property
  Public Property YClear As Double
    Set(value As Double)
      Me.m_YClear = value
    End Set
    Get
      Return Me.m_YClear
    End Get
  End Property
  Public Property XBorder As Double
    Set(value As Double)
      Me.m_XBorder = value
    End Set
    Get
      Return Me.m_XBorder
    End Get
  End Property
  Public Property YBorder As Double
    Set(value As Double)
      Me.m_YBorder = value
    End Set
    Get
      Return Me.m_YBorder
    End Get
  End Property
End Class
