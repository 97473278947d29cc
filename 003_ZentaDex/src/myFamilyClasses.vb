' Groups Revit family instances by room and turns them into export text in which each value is
' followed by "{" and each row is closed by "}". myRoomFamilyInstances keeps one entry per room id
' in a list that myAdd creates or extends. myMasterRoomFamilies holds either a room's instances or
' a myExtraFamType of preloaded rows, counts instances per symbol, and builds symbol rows or
' instance rows from its Parameters list. In myExtraFamType, each myFam's ParameterValues line up
' by index with the type's ParNames, and AssignmyFamValues copies known columns into named
' properties. myStringAndCount merges adjacent equal strings by adding their counts.
Imports System.Runtime.CompilerServices

Public Class myRoomFamilyInstances
    ''' <summary>
    ''' Scans the list in order and returns the first entry whose room has the same Id.IntegerValue
    ''' as rm. It returns Nothing when the list is Nothing or when no room matches.
    ''' </summary>
    Public Shared Function myFind(ByVal rm As Autodesk.Revit.DB.Architecture.Room, ByRef mrfil As List(Of myRoomFamilyInstances)) As myRoomFamilyInstances
        If mrfil Is Nothing Then Return Nothing
        For Each mrfi As myRoomFamilyInstances In mrfil
            If rm.Id.IntegerValue = mrfi.Room.Id.IntegerValue Then
                Return mrfi
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The list is ByRef so a list created here reaches the caller. An instance is added to an
    ''' existing room entry when one matches, otherwise a new entry is appended. Every path returns
    ''' True.
    ''' </summary>
    Public Shared Function myAdd(ByVal rm As Autodesk.Revit.DB.Architecture.Room, ByVal fi As Autodesk.Revit.DB.FamilyInstance, ByRef mrfil As List(Of myRoomFamilyInstances))
        If mrfil Is Nothing Then
            mrfil = New List(Of myRoomFamilyInstances)
            mrfil.Add(New myRoomFamilyInstances(rm, fi))
            Return True
        End If
        For Each mrfi As myRoomFamilyInstances In mrfil
            If rm.Id.IntegerValue = mrfi.Room.Id.IntegerValue Then
                mrfi.myAddFamilyInstance(fi)
                Return True
            End If
        Next
        Dim NewMRFI As New myRoomFamilyInstances(rm, fi)
        mrfil.Add(NewMRFI)
        Return True
    End Function
    ''' <summary>
    ''' Wraps the single instance into a new list through myToList, so later myAddFamilyInstance
    ''' calls grow that list.
    ''' </summary>
    Public Sub New(ByVal r As Autodesk.Revit.DB.Architecture.Room, ByVal fi As Autodesk.Revit.DB.FamilyInstance)
        Room = r
        FamilyInstances = fi.myToList
    End Sub
    ''' <summary>
    ''' Stores the caller's list reference itself, so instances added later also appear in the
    ''' caller's list.
    ''' </summary>
    Public Sub New(ByVal r As Autodesk.Revit.DB.Architecture.Room, ByVal fil As List(Of Autodesk.Revit.DB.FamilyInstance))
        Room = r
        FamilyInstances = fil
    End Sub
    Public Sub myAddFamilyInstance(ByVal fi As Autodesk.Revit.DB.FamilyInstance)
        FamilyInstances.Add(fi)
    End Sub
    Public Property Room() As Autodesk.Revit.DB.Architecture.Room
    Public Property FamilyInstances() As List(Of Autodesk.Revit.DB.FamilyInstance)

End Class

Public Class mySymWithCount
    Public Property FamilySymbol() As Autodesk.Revit.DB.FamilySymbol
    Public Property Count() As Integer
End Class
Public Class myMasterRoomFamilies

    Public Property ExtraFamilyType As myExtraFamType
    Public Property Filter As String
    Public Property CatsString As String
    ''' <summary>
    ''' Splits CatsString on "/", so "Doors/Windows" gives {"Doors", "Windows"}. It is Nothing when
    ''' CatsString is unset.
    ''' </summary>
    Public ReadOnly Property CatsList As List(Of String)
        Get
            If CatsString Is Nothing Then Return Nothing
            Return CatsString.Split("/").ToList
        End Get
    End Property
    Public Property Room As Autodesk.Revit.DB.Architecture.Room
    ''' <summary>
    ''' Compared with Room in the uniqueid branch of the symbol export, which decides between real
    ''' values and a counter.
    ''' </summary>
    Public Property RoomSourceForFamilies As Autodesk.Revit.DB.Architecture.Room
    Public Property FamilyInstances As List(Of Autodesk.Revit.DB.FamilyInstance)
    ''' <summary>
    ''' Builds two lists aligned by index: distinct symbols that pass Filter, and the number of
    ''' instances of each. A complexRule result of 0 or -1 drops a symbol. Counting then runs over
    ''' all FamilyInstances by symbol id. For example, instances of A, A and B, with B filtered out,
    ''' give one entry: A with count 2.
    ''' </summary>
    Public ReadOnly Property FamilySymbolsWithCount() As List(Of mySymWithCount)
        Get
            Dim retval As New List(Of mySymWithCount)
            Dim fams As New List(Of Autodesk.Revit.DB.FamilySymbol)
            For Each fi As Autodesk.Revit.DB.FamilyInstance In FamilyInstances
                If Not String.IsNullOrWhiteSpace(Filter) Then
                    Dim cc As Integer = 0
                    cc = ImportExportFormatted.complexRule(fi.Symbol, Filter, Nothing)
                    If cc = 0 OrElse cc = -1 Then Continue For
                End If
                ' De-duplicates through myContains, so each symbol appears once no matter how many
                ' instances share it.
                If Not fams.myContains(fi.Symbol) Then fams.Add(fi.Symbol)
            Next

            Dim cnts As New List(Of Integer)
            For Each fam As Autodesk.Revit.DB.FamilySymbol In fams
                Dim cnt As Integer = 0
                For Each fi As Autodesk.Revit.DB.FamilyInstance In FamilyInstances
                    If fi.Symbol.Id.IntegerValue = fam.Id.IntegerValue Then
                        cnt += 1
                    End If
                Next
                cnts.Add(cnt)
            Next
            For index = 0 To fams.Count - 1
                retval.Add(New mySymWithCount With {
                               .FamilySymbol = fams.ElementAt(index),
                               .Count = cnts.ElementAt(index)})
            Next
            Return retval
        End Get
    End Property
    ''' <summary>
    ''' Reports whether rm's room is in the list and hands the match back through retmMMRF. A
    ''' Nothing rm returns True without setting retmMMRF, and a Nothing list returns False.
    ''' </summary>
    Public Shared Function myContains(ByVal list As List(Of myMasterRoomFamilies), ByVal rm As Autodesk.Revit.DB.Architecture.Room, Optional ByRef retmMMRF As myMasterRoomFamilies = Nothing) As Boolean
        If list Is Nothing Then Return False
        If rm Is Nothing Then Return True
        For Each mmrf As myMasterRoomFamilies In list
            If mmrf.Room.Id.myIntegerValue = rm.Id.myIntegerValue Then
                retmMMRF = mmrf
                Return True
            End If
        Next
        Return False
    End Function
    Public Property Parameters As List(Of String)
    ''' <summary>
    ''' True when there is at least one instance or an extra family type can supply rows instead.
    ''' </summary>
    Public ReadOnly Property hasFamilies As Boolean
        Get
            If FamilyInstances IsNot Nothing AndAlso FamilyInstances.Count > 0 Then Return True
            If ExtraFamilyType IsNot Nothing Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Writes one row per counted symbol. For example, Parameters {"Type Mark", "count"} on a
    ''' symbol whose mark reads D1, with three instances, gives "D1{3}". When FamilyInstances is
    ''' Nothing, the extra type supplies the text instead. When both are Nothing, the result is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property returnSymbolValsForExport() As String
        Get
            Dim retVal As String
            If Not FamilyInstances Is Nothing Then
                retVal = ""
                Dim uid As Integer = 0
                For Each sc As mySymWithCount In FamilySymbolsWithCount
                    Dim kount As Integer = sc.Count
                    Dim f As Autodesk.Revit.DB.FamilySymbol = sc.FamilySymbol
                    ' A second test using conditionCheck with "\" as separator. A result of 0
                    ' skips the symbol even though it passed complexRule earlier.
                    If ImportExportFormatted.conditionCheck(f, Filter, "\", Nothing) = 0 Then Continue For
                    For Each p As String In Parameters
                        ' A "room:" prefix reads from the room instead of the symbol, with the
                        ' prefix removed case-insensitively, so "Room:Number" asks for "Number".
                        If p.ToLower.Contains("room:") AndAlso Room IsNot Nothing Then
                            retVal &= Utils.getSetParValMulti(Room, p.myReplaceCaseInsensitive("room:", ""), "NotSet", True, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, True) & "{"
                        ElseIf p.ToLower.Equals("uniqueid") Then
                            ' Only when the room is its own source of families is the symbol's
                            ' real value written. Otherwise a counter starting at 0 on each
                            ' property read is written.
                            If Room.Id.IntegerValue = RoomSourceForFamilies.Id.IntegerValue Then
                                retVal &= Utils.getSetParValMulti(f, p, "NotSet", True, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, True) & "{"
                            Else
                                retVal &= uid & "{"
                                uid += 1
                            End If
                        ElseIf p.ToLower.Equals("count") Then
                            retVal &= kount & "{"
                        ElseIf p.Contains("=") Then
                            retVal &= p & "{"
                        Else
                            retVal &= Utils.getSetParValMulti(f, p, "NotSet", True, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, True) & "{"
                        End If
                    Next
                    ' Drops the trailing separator before closing the row, so fields a and b give
                    ' "a{b}".
                    retVal = trimEnd(retVal, "{") & "}"
                Next
            ElseIf Not ExtraFamilyType Is Nothing Then
                ' Used only when FamilyInstances is Nothing, and the row filter is passed through.
                retVal = ExtraFamilyType.returnValsForExport(Parameters.ToArray, Room, CatsList, Filter)
            End If

            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Writes one row per instance with no filtering. The uniqueid column is always the running
    ''' counter.
    ''' </summary>
    Public ReadOnly Property returnInstanceValsForExport() As String
        Get
            Dim retVal As String
            If Not FamilyInstances Is Nothing Then
                retVal = ""
                Dim uid As Integer = 0
                For Each f As Autodesk.Revit.DB.FamilyInstance In FamilyInstances
                    For Each p As String In Parameters
                        If p.ToLower.Contains("room:") AndAlso Room IsNot Nothing Then
                            retVal &= Utils.GetSetParVal(Room, p.myReplaceCaseInsensitive("room:", ""), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & "{"
                        ElseIf p.ToLower.Equals("uniqueid") Then
                            retVal &= uid & "{"
                            uid += 1
                        Else
                            retVal &= Utils.GetSetParVal(f, p, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & "{"
                        End If
                    Next
                    ' No trimming happens here, so two fields give "a{b{}", unlike the symbol
                    ' rows.
                    retVal &= "}"
                Next
            ElseIf Not ExtraFamilyType Is Nothing Then
                ' Unlike the symbol export, no filter is passed, so every extra row of the listed
                ' categories is eligible.
                retVal = ExtraFamilyType.returnValsForExport(Parameters.ToArray, Room, CatsList)
            End If
            Return retVal
        End Get
    End Property
End Class
Public Class myExtraFamType
    Private mName As String
    Private mDesc As String
    ''' <summary>
    ''' Column names, where position i names the value at index i of each myFam's ParameterValues.
    ''' </summary>
    Private mParNames As New List(Of String)
    Private mFams As New List(Of myFam)
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return mDesc
        End Get
        Set(ByVal value As String)
            mDesc = value
        End Set
    End Property
    Public Property ParNames() As List(Of String)
        Get
            Return mParNames
        End Get
        Set(ByVal value As List(Of String))
            mParNames = value
        End Set
    End Property
    Public Property families() As List(Of myFam)
        Get
            Return mFams
        End Get
        Set(ByVal value As List(Of myFam))
            mFams = value
        End Set
    End Property
    ''' <summary>
    ''' Writes one "}"-closed row per family that passes the category and filter checks, using the
    ''' same field rules as the symbol export.
    ''' </summary>
    Public Function returnValsForExport(ByVal reqPars As String(), Optional ByVal room As Autodesk.Revit.DB.Architecture.Room = Nothing, Optional ByVal CatsList As List(Of String) = Nothing, Optional ByVal filter As String = Nothing) As String
        Dim retVal As String = ""
        Dim uid As Integer = 0
        For Each f As myFam In families()
            ' Skips a family whose CategoryName is not in CatsList when a category list is given.
            If (Not CatsList.myContains(f.CategoryName)) And CatsList IsNot Nothing Then Continue For
            ' Kept only when conditionCheck returns exactly 1.
            If Not myFam.meetsFilterRule(f, filter) Then Continue For
            For Each p As String In reqPars
                ' A stored column takes priority, so a ParNames entry named "count" or "uniqueid"
                ' is written from the data rather than computed. IndexOf takes the first matching
                ' column.
                If ParNames.Contains(p) Then
                    Dim i As Integer = ParNames.IndexOf(p)
                    Dim v As String = f.ParameterValues(i)
                    retVal &= v & "{"
                ElseIf p.ToLower.Contains("room:") AndAlso room IsNot Nothing Then
                    retVal &= Utils.getSetParValMulti(room, p.myReplaceCaseInsensitive("room:", ""), "NotSet", True, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, True) & "{"
                ElseIf p.ToLower.Equals("uniqueid") Then
                    retVal &= uid & "{"
                    uid += 1
                ElseIf p.ToLower.Equals("count") Then
                    ' Uses the Count set by AssignmyFamValues from a "count" column.
                    retVal &= f.Count & "{"
                ElseIf p.Substring(0, 1).Equals("=") Then
                    retVal &= p & "{"
                Else
                    ' An unknown name still produces an empty field, which keeps columns aligned
                    ' across rows.
                    retVal &= "{"
                End If
            Next
            retVal = trimEnd(retVal, "{") & "}"
        Next
        Return retVal
    End Function
    Public Sub New()
        ' Runs while mFams and mParNames are still empty, so it has effect only when called again
        ' after they are filled.
        Me.AssignmyFamValues()
    End Sub
    ''' <summary>
    ''' Matches column names case-insensitively, and both "name" and "type name" set FamilyType.
    ''' CInt throws when a count or cost value is not numeric.
    ''' </summary>
    Public Sub AssignmyFamValues()
        For Each ff As myFam In mFams
            For i As Integer = 0 To mParNames.Count - 1
                Select Case mParNames(i).ToLower
                    Case "type mark" : ff.TypeMark = ff.ParameterValues(i)
                    Case "path" : ff.Path = ff.ParameterValues(i)
                    Case "category" : ff.CategoryName = ff.ParameterValues(i)
                    Case "family" : ff.FamilyName = ff.ParameterValues(i)
                    Case "name", "type name" : ff.FamilyType = ff.ParameterValues(i)
                    Case "count" : ff.Count = CInt(ff.ParameterValues(i))
                    Case "cost" : ff.Cost = CInt(ff.ParameterValues(i))
                End Select
            Next
        Next
    End Sub
End Class
Public Class myFam
    ''' <summary>
    ''' Check a myFam to see if meets a filter rule, given a comma
    ''' separated filter string in the filter argument
    ''' </summary>
    ''' <param name="mff">the myFam</param>
    ''' <param name="filter">The filter string with ; separating values 
    ''' and | separating ands </param>
    Public Shared Function meetsFilterRule(ByVal mff As myFam, ByVal filter As String) As Boolean
        ' Passes the row's own ParameterNames so conditionCheck can find values by column name.
        Dim res As Integer = ImportExportFormatted.conditionCheck(mff, filter, mff.ParameterNames, Nothing, "\")
        If res = 1 Then Return True
        Return False
    End Function
    Private mTypeMark As String
    Private mParVals As New List(Of String)
    Private mParNames As New List(Of String)
    Private mCount As Integer
    Private mCost As String
    Private mInProject As Boolean
    Private mInExcel As Boolean
    Private mOnDisk As Boolean
    Private mPath As String
    Private mFamilyName As String
    Private mFamilyType As String
    Private mCategory As Autodesk.Revit.DB.Category
    Private mCatName As String

    Public Property CategoryName() As String
        Get
            Return mCatName
        End Get
        Set(ByVal value As String)
            mCatName = value

        End Set
    End Property
    Public Property Category() As Autodesk.Revit.DB.Category
        Get
            ' Without an explicit category, the category is looked up from mCatName through
            ' Utils.getCat on every read. The result is not stored.
            If mCategory Is Nothing Then
                Return Utils.getCat(mCatName, "", Nothing, Autodesk.Revit.DB.BuiltInCategory.INVALID)
            End If
            Return mCategory
        End Get
        Set(ByVal value As Autodesk.Revit.DB.Category)
            mCategory = value
        End Set
    End Property
    Public Property FamilyType() As String
        Get
            Return mFamilyType
        End Get
        Set(ByVal value As String)
            mFamilyType = value
        End Set
    End Property
    Public Property FamilyName() As String
        Get
            Return mFamilyName
        End Get
        Set(ByVal value As String)
            mFamilyName = value
        End Set
    End Property
    Public Property Path()
        Get
            Return mPath
        End Get
        Set(ByVal value)
            mPath = value
        End Set
    End Property
    Public Property InProject() As Boolean
        Get
            Return mInProject
        End Get
        Set(ByVal value As Boolean)
            mInProject = value
        End Set
    End Property
    Public Property InExcel() As Boolean
        Get
            Return mInExcel
        End Get
        Set(ByVal value As Boolean)
            mInExcel = value
        End Set
    End Property
    Public Property OnDisk() As Boolean
        Get
            Return mOnDisk
        End Get
        Set(ByVal value As Boolean)
            mOnDisk = value
        End Set
    End Property
    Public Property TypeMark() As String
        Get
            Return mTypeMark
        End Get
        Set(ByVal value As String)
            mTypeMark = value
        End Set
    End Property
    Public Property Count() As Integer
        Get
            Return mCount
        End Get
        Set(ByVal value As Integer)
            mCount = value
        End Set
    End Property
    Public Property Cost() As Integer
        Get
            Return mCost
        End Get
        Set(ByVal value As Integer)
            mCost = value
        End Set
    End Property
    Public Property ParameterValues() As List(Of String)
        Get
            Return mParVals
        End Get
        Set(ByVal value As List(Of String))
            mParVals = value
        End Set
    End Property
    Public Property ParameterNames() As List(Of String)
        Get
            Return mParNames
        End Get
        Set(ByVal value As List(Of String))
            mParNames = value
        End Set
    End Property
    Public Sub New()
    End Sub

End Class
''' <summary>
''' Treats two rows as equal when family name, type name and category text all match.
''' </summary>
Public Class myfamEqualityComparer
    Implements IEqualityComparer(Of myFam)
    Dim xExt As String
    Dim yExt As String
    Dim caseiComp As New System.Collections.CaseInsensitiveComparer

    Public Shadows Function GetHashCode(obj As myFam) As Integer Implements IEqualityComparer(Of myFam).GetHashCode

    End Function

    Public Overloads Function Equals(x As myFam, y As myFam) As Boolean Implements IEqualityComparer(Of myFam).Equals
        ' And does not short-circuit, so all three comparisons run, and each Category read may
        ' trigger a getCat lookup.
        Return x.FamilyName.Equals(y.FamilyName) And x.FamilyType.Equals(y.FamilyType) And x.Category.ToString.Equals(y.Category.ToString)
    End Function
End Class
Public Class myStringAndCount
    Public Property firstVal() As String

    Public Property Str() As String

    Public Property Count() As Integer

    Public Sub New(ByVal s As String, ByVal cnt As Integer, ByVal fVal As String)
        Me.Count = -1
        Me.Str = s
        Me.Count = cnt
        Me.firstVal = fVal
    End Sub
    ''' <summary>
    ''' Merges only with the last item, so counts 1 for "A", "A", "B", "A" give A 2, B 1, A 1. The
    ''' firstVal of a run stays that of its first item. Last throws on an empty list, so valList
    ''' must already hold an item.
    ''' </summary>
    Public Shared Sub addValue(ByVal s As String, ByVal cnt As Integer, ByVal fval As String, ByRef valList As List(Of myStringAndCount))
        If valList.Last.Str.Equals(s) Then
            valList.Last.Count += cnt
        Else
            valList.Add(New myStringAndCount(s, cnt, fval))
        End If
    End Sub
End Class
