' Keeps the element ids of the views made for one room, along with the lines and depth stored for
' each elevation direction. Given a view id, it can look up that direction's sublines or depth.
' usedSheets walks a fixed subset of the stored views, finds the sheet each one sits on, and
' returns each sheet once.
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

''' <summary>
''' class to organise views for room information
''' </summary>
''' <remarks></remarks>
Public Class roomViews

    ''' <summary>
    ''' Compares the id's integer value against each direction in turn; the first match wins, and an
    ''' unmatched id returns Nothing.
    ''' </summary>
    Function myGetSublines(vid As DB.ElementId) As List(Of DB.Line)
        Select Case vid.IntegerValue
            Case myIntegerValue(North) : Return NorthSublines
            Case myIntegerValue(South) : Return SouthSublines
            Case myIntegerValue(West) : Return WestSublines
            Case myIntegerValue(East) : Return EastSublines
            Case myIntegerValue(SouthCallout) : Return SouthCalloutSublines
        End Select
    End Function
    ''' <summary>
    ''' Uses the same matching as myGetSublines; an unmatched id returns 0.
    ''' </summary>
    Function myGetViewDepth(vid As DB.ElementId) As Double
        Select Case vid.IntegerValue
            Case myIntegerValue(North) : Return NorthDepth
            Case myIntegerValue(South) : Return SouthDepth
            Case myIntegerValue(West) : Return WestDepth
            Case myIntegerValue(East) : Return EastDepth
            Case myIntegerValue(SouthCallout) : Return SouthCalloutDepth
        End Select
    End Function
    ''' <summary>
    ''' usedSheets consults only the first id here.
    ''' </summary>
    Property MultiElev As New List(Of DB.ElementId)
    ''' <summary>
    ''' usedSheets consults only the first entry's CallOut.
    ''' </summary>
    Property callOuts As New List(Of mySectClass)
    Sub New()
    End Sub

    ''' <summary>
    ''' Checks the plan, East, the first 3D view, the first multi-elevation and the first callout,
    ''' in that order; RCP, the key plan and the other directions are not checked.
    ''' </summary>
    Function usedSheets() As List(Of DB.ViewSheet)
        Dim vs As DB.ViewSheet = Nothing
        ' Ids rather than sheets are collected, so a sheet shared by several views is added once,
        ' in the order it was first found.
        Dim vsList As New List(Of DB.ElementId)
        Dim dvv As DB.View = myGetElement(Plan)
        If dvv IsNot Nothing Then
            myIsViewOnSheet(dvv, False, Nothing, vs, False)
            If vs IsNot Nothing Then
                If Not vsList.myContainsElementID(vs.Id) Then vsList.Add(vs.Id)
            End If
        End If
        dvv = myGetElement(East)
        If dvv IsNot Nothing Then
            myIsViewOnSheet(dvv, False, Nothing, vs, False)
            If vs IsNot Nothing Then
                If Not vsList.myContainsElementID(vs.Id) Then vsList.Add(vs.Id)
            End If
        End If
        dvv = myGetElement(threeD1)
        If dvv IsNot Nothing Then
            myIsViewOnSheet(dvv, False, Nothing, vs, False)
            If vs IsNot Nothing Then
                If Not vsList.myContainsElementID(vs.Id) Then vsList.Add(vs.Id)
            End If
        End If
        If MultiElev IsNot Nothing Then
            If MultiElev.Count > 0 Then
                dvv = myGetElement(MultiElev.First)
                If dvv IsNot Nothing Then
                    myIsViewOnSheet(dvv, False, Nothing, vs, False)
                    If vs IsNot Nothing Then
                        If Not vsList.myContainsElementID(vs.Id) Then vsList.Add(vs.Id)
                    End If
                End If
            End If
        End If
        If callOuts IsNot Nothing Then
            If callOuts.Count > 0 Then
                dvv = callOuts.First.CallOut
                If dvv IsNot Nothing Then
                    ' IsValidObject is false once the callout view has been deleted from the
                    ' document, so a stale wrapper is skipped before use.
                    If dvv.IsValidObject Then
                        myIsViewOnSheet(dvv, False, Nothing, vs, False)
                        If vs IsNot Nothing Then
                            If Not vsList.myContainsElementID(vs.Id) Then vsList.Add(vs.Id)
                        End If
                    End If
                End If
            End If
        End If
        Dim rv As New List(Of DB.ViewSheet)
        For Each vsi As DB.ElementId In vsList
            ' Each id resolves back to its sheet, keeping the order in which it was found.
            rv.Add(myGetElement(vsi))
        Next
        Return rv
    End Function

    Property Plan As DB.ElementId
    Property RCP As DB.ElementId
    Property KeyPlan As DB.ElementId
    Property North As DB.ElementId

    ''' <summary>
    ''' Returned by myGetSublines for North's id; the other directions' sublines and depths below
    ''' are looked up the same way.
    ''' </summary>
    Property NorthSublines As List(Of Line)
    Property NorthDepth As Double


    Property East As DB.ElementId

    Property EastSublines As List(Of Line)
    Property EastDepth As Double


    Property South As DB.ElementId

    Property SouthSublines As List(Of Line)
    Property SouthDepth As Double

    Property SouthCallout As DB.ElementId

    Property SouthCalloutSublines As List(Of Line)
    Property SouthCalloutDepth As Double

    Property West As DB.ElementId

    Property WestSublines As List(Of Line)
    Property WestDepth As Double


    Property threeD1 As DB.ElementId
    Property threeD2 As DB.ElementId
    Property Schedule As New List(Of DB.ElementId)
    Property Room As DB.ElementId
End Class
