' Groups the Revit element ids of the views tied to one scope box. These are lists of plans,
' reflected ceiling plans, and east-west and north-south sections, plus one id for each of four
' directions and two 3D views. It also keeps the levels of each 3D view and the sheet number
' string. Every member is a plain get/set with no checks, so callers fill an instance and read it
' back later.
Imports Autodesk.Revit.DB

Public Class zoneViewsViews
  Private mScopeBox As ElementId
  ''' <summary>
  ''' Each list starts empty rather than Nothing, so callers can Add ids without first assigning a
  ''' list.
  ''' </summary>
  Private mPlan As List(Of ElementId) = New List(Of ElementId)
  Private mRCP As List(Of ElementId) = New List(Of ElementId)
  Private mSectEW As List(Of ElementId) = New List(Of ElementId)
  Private mSectNS As List(Of ElementId) = New List(Of ElementId)
  ''' <summary>
  ''' Holds one id per compass direction, unlike the plan and section lists; each stays Nothing
  ''' until it is set.
  ''' </summary>
  Private mNorth As ElementId
  Private mEast As ElementId
  Private mSouth As ElementId
  Private mWest As ElementId
  ''' <summary>
  ''' Level ids for the first and second 3D views are kept apart from the ids of the views
  ''' themselves.
  ''' </summary>
  Private m3D1Levels As List(Of ElementId) = New List(Of ElementId)
  Private m3D2Levels As List(Of ElementId) = New List(Of ElementId)
  Private m3D1 As ElementId
  Private m3D2 As ElementId 'section boxed 3D.
  Private mSheetNumberStr As String 'to save the exact string of the sheet template numbers from the spreadsheet.

  Public Property SheetNumberString As String
    Set(value As String)
      mSheetNumberStr = value
    End Set
    Get
      Return mSheetNumberStr
    End Get
  End Property
  Public Property SectEW As List(Of ElementId)
    Set(value As List(Of ElementId))
      ' The setter stores the caller's list object itself, so later changes made through either
      ' reference are seen by both; the same holds for the other list setters.
      mSectEW = value 'can have more than one
    End Set
    Get
      Return mSectEW
    End Get
  End Property
  Public Property SectNS As List(Of ElementId)
    Set(value As List(Of ElementId))
      mSectNS = value 'can have more than one
    End Set
    Get
      Return mSectNS
    End Get
  End Property
  Public Property Plan As List(Of ElementId)
    Set(value As List(Of ElementId))
      mPlan = value 'can have more than 1 level per Zone View
    End Set
    Get
      Return mPlan
    End Get
  End Property
  Public Property RCP As List(Of ElementId)
    Set(value As List(Of ElementId))
      mRCP = value 'can have more than 1 level per Zone View
    End Set
    Get
      Return mRCP
    End Get
  End Property
  Public Property North As ElementId
    Set(value As ElementId)
      mNorth = value
    End Set
    Get
      Return mNorth
    End Get
  End Property
  Public Property East As ElementId
    Set(value As ElementId)
      mEast = value
    End Set
    Get
      Return mEast
    End Get
  End Property
  Public Property South As ElementId
    Set(value As ElementId)
      mSouth = value
    End Set
    Get
      Return mSouth
    End Get
  End Property
  Public Property West As ElementId
    Set(value As ElementId)
      mWest = value
    End Set
    Get
      Return mWest
    End Get
  End Property
  Public Property threeD1 As ElementId
    Set(value As ElementId)
      m3D1 = value
    End Set
    Get
      Return m3D1
    End Get
  End Property
  Public Property threeD2 As ElementId
    Set(value As ElementId)
      m3D2 = value
    End Set
    Get
      Return m3D2
    End Get
  End Property
  Public Property threeD1Levels As List(Of ElementId)
    Set(value As List(Of ElementId))
      m3D1Levels = value
    End Set
    Get
      Return m3D1Levels
    End Get
  End Property
  Public Property threeD2Levels As List(Of ElementId)
    Set(value As List(Of ElementId))
      m3D2Levels = value
    End Set
    Get
      Return m3D2Levels
    End Get
  End Property
  Public Property ScopeBoxID() As ElementId
    Set(ByVal value As ElementId)
      mScopeBox = value

    End Set
    Get
      Return mScopeBox
    End Get
  End Property
End Class
