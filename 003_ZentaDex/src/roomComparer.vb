' Supplies sort orders for Revit elements: rooms compare case-insensitively by Number, and family
' symbols compare by one composite string key. Without a parameter-name list, that key joins a
' built-in parameter string, the family name, the type name and the id. With a list, it joins the
' values of the list's first two parameters and the id. Values pass through myPadAllNums at width
' 16 before comparison.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports System.Collections
Public Class roomComparer
    Implements IComparer(Of Room)
    Private xExt As String
    Private yExt As String

    Private caseiComp As CaseInsensitiveComparer = New CaseInsensitiveComparer()
    Public Function Compare(x As Room, y As Room) As Integer Implements IComparer(Of Room).Compare
        xExt = x.Number
        yExt = y.Number
        Return caseiComp.Compare(xExt, yExt)
    End Function
End Class

Public Class familySymbolComparer
    Implements IComparer(Of DB.FamilySymbol)
    Private xExt As String
    Private yExt As String
    Private pl As List(Of String)

    Private caseiComp As CaseInsensitiveComparer = New CaseInsensitiveComparer()
    Public Function Compare(x As FamilySymbol, y As FamilySymbol) As Integer Implements IComparer(Of FamilySymbol).Compare
        If pl Is Nothing Then
            ' Joining the fields with '{' into one string lets earlier fields dominate the order
            ' and leaves the integer id to break ties.
            xExt = x.Parameter(CType(-1001405, BuiltInParameter)).AsString & "{" & x.Family.Name & "{" & x.Name & "{" & x.Id.IntegerValue
            yExt = y.Parameter(CType(-1001405, BuiltInParameter)).AsString & "{" & y.Family.Name & "{" & y.Name & "{" & y.Id.IntegerValue
            Return caseiComp.Compare(myPadAllNums(xExt, 16), myPadAllNums(yExt, 16))
        Else
            Dim xp As String = parStr(x, pl)
            Dim yp As String = parStr(y, pl)
            Return caseiComp.Compare(xp, yp)
        End If
    End Function

    Private Function parStr(fs As FamilySymbol, pl As List(Of String)) As String
        Dim str As String = ""
        ' Only pl(0) and pl(1) are read, so the list must hold at least two names.
        For ind As Integer = 0 To 1
            str &= myPadAllNums(getSetParValMulti(fs, pl(ind)), 16) & "}"
        Next
        Return str & fs.Id.IntegerValue.ToString
    End Function
    ''' <summary>
    ''' Passing no list selects the default key.
    ''' </summary>
    Sub New(Optional pars As List(Of String) = Nothing)
        pl = pars
    End Sub
End Class
