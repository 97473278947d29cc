' Builds a labelled tree of quick-select items. Each myItem links to its Parent and keeps children
' in a SortedList keyed by string, plus optional element ids. Root, getpath, checkAbove and
' rootParList each walk Parent links upward, so all of them depend on those links forming a chain
' that ends at an item with no parent.
Imports System.Collections.Generic
Imports Autodesk.Revit.DB

Public Class myItem
    Private mItem As String = Nothing
    Property Item As String
        Get
            Return mItem
        End Get
        Set(value As String)
            ' Blank or whitespace labels are stored as "Null"; before any assignment the label is
            ' Nothing.
            If String.IsNullOrWhiteSpace(value) Then mItem = "Null" Else mItem = value
        End Set
    End Property
    ''' <summary>
    ''' The number is returned as text; it is 0 when no id list has been assigned.
    ''' </summary>
    ReadOnly Property Count As String   'make readonly because its based on array owned by object
        Get
            If elementIDS Is Nothing Then
                Return 0
            Else
                Return elementIDS.Count
            End If
        End Get
    End Property
    ''' <summary>
    ''' Children stay ordered by key, and adding an existing key with Add throws.
    ''' </summary>
    Property SubItems As New SortedList(Of String, myItem)
    Property Parent As myItem
    Property Path As String
    Sub New(Optional parentItem As myItem = Nothing)
        Parent = parentItem
    End Sub
    ''' <summary>
    ''' Marks this item and every ancestor up to the root as checked; with no Return, the result is
    ''' always 0.
    ''' </summary>
    Function checkAbove() As Integer
        Dim mypar As myItem, cc As Integer = 0
        mypar = Me
        Do While Not mypar.Parent Is Nothing
            mypar.isChecked = True
            mypar = mypar.Parent
        Loop
        mypar.isChecked = True
    End Function
    ''' <summary>
    ''' Joins labels from the root down with "|", e.g. Walls, Basic, Generic gives
    ''' "Walls|Basic|Generic".
    ''' </summary>
    Function getpath() As String
        getpath = Item
        Dim par As myItem = Parent
        While Not par Is Nothing
            getpath = par.Item & "|" & getpath
            par = par.Parent
        End While
    End Function
    Property NoExpand As Boolean = False   'set if no subitems are to be sought
    ''' <summary>
    ''' An item with no parent is its own root.
    ''' </summary>
    ReadOnly Property Root() As myItem
        Get
            Dim RootP As myItem = Me.Parent
            If Not RootP Is Nothing Then
                Do While Not RootP.Parent Is Nothing
                    RootP = RootP.Parent
                Loop
                Root = RootP
            Else
                Root = Me
            End If

        End Get
    End Property
    Property isChecked As Boolean
    ''' <summary>
    ''' Becomes True on any assignment to elementIDS, including Nothing, and is not reset here.
    ''' </summary>
    Property ElementIDSareSet As Boolean = False
    Private mElementIDs As List(Of ElementId)
    Property elementIDS As List(Of ElementId)
        Get
            Return mElementIDs
        End Get
        Set(value As List(Of ElementId))
            mElementIDs = value
            ElementIDSareSet = True
        End Set
    End Property
    ''' <summary>
    ''' Looks only at direct children, not deeper descendants.
    ''' </summary>
    ReadOnly Property hasCheckedSubItem() As Boolean
        Get
            If SubItems Is Nothing Then Return False
            If SubItems.Count = 0 Then Return False
            For Each itm In SubItems.Values
                If itm.isChecked Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Private mrootParList As SortedList(Of String, List(Of String))     'only set this for the top entry level. 
    ''' <summary>
    ''' The getter reads the root's stored list, so a value set on a non-root item is never returned
    ''' by this property.
    ''' </summary>
    Property rootParList As SortedList(Of String, List(Of String))
        Get
            Dim rpar As myItem = Parent
            If rpar IsNot Nothing Then
                Do Until rpar.Parent Is Nothing
                    rpar = rpar.Parent
                Loop
                Return rpar.mrootParList
            Else
                Return mrootParList
            End If
        End Get
        Set(value As SortedList(Of String, List(Of String)))
            mrootParList = value
        End Set
    End Property

End Class




Public Class myItemComparer
    Implements IComparer(Of myItem)
    Function Compare(x As myItem, y As myItem) As Integer _
        Implements IComparer(Of myItem).Compare
        ' Compare is invoked when Sort is executed.
        If x IsNot Nothing And y IsNot Nothing Then
            Return String.Compare(x.Item, y.Item)
        Else
            ' Nothing converts to 0, so a pair with either item missing counts as equal.
            Return Nothing
        End If


    End Function
End Class
