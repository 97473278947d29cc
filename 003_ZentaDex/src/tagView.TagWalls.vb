Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Public Class tagView

    ''' <summary>
    ''' Tags the walls of the view that have no tag in it yet, as tagFamiliesinView does for the
    ''' other categories, which leave walls out. Nothing is done unless Walls is among cats. With a
    ''' room (or its reference) only the walls around it are tagged; with includeLinks linked walls
    ''' too. A multi-category tag type "family:type" is used when one is named. New tags are added
    ''' to tags, and retTagClash is set when a tag could not be moved clear. The log has one
    ''' "Wall{...}" row per wall, each ending in "}".
    ''' </summary>
    Public Shared Function tagWallsinView(ByVal v As View, ByVal cats As List(Of Category), ByVal mytextOrigin As textOrigin,
                                          ByVal withLeader As Boolean, ByVal tagRotation As Utils.tagRot,
                                          Optional ByRef retTagClash As Boolean = False,
                                          Optional ByVal multiCatTagName As String = "<None>",
                                          Optional ByVal clashD As Boolean = False,
                                          Optional ByVal includeLinks As Boolean = False,
                                          Optional ByVal rm As Room = Nothing,
                                          Optional ByVal rmRef As Reference = Nothing,
                                          Optional ByRef tags As List(Of IndependentTag) = Nothing) As String
        If tags Is Nothing Then tags = New List(Of IndependentTag)
        If v Is Nothing OrElse cats Is Nothing Then Return ""
        Dim wallCat As Category = cats.FirstOrDefault(Function(c) c IsNot Nothing AndAlso c.Id.IntegerValue = BuiltInCategory.OST_Walls)
        If wallCat Is Nothing Then Return ""

        Dim rms As New List(Of Room)
        If rm Is Nothing AndAlso rmRef IsNot Nothing Then rm = TryCast(rmRef.myGetElement(Nothing), Room)
        If rm IsNot Nothing Then rms.Add(rm)
        Dim refs As New List(Of Reference)
        Dim walls As List(Of Element)
        If isElev(v) Then
            walls = UpdGetCatElementsinElevationView(v, rms, wallCat, False, includeLinks, refs, False, True)
        Else
            walls = updGetCatElementsinPlanView(v, rms, wallCat, False, includeLinks, refs, False, True, Nothing)
        End If

        ' Walls that already carry a tag in this view are skipped, so a second run adds none.
        Dim tagged As New List(Of mylinkedID)
        For Each tg As IndependentTag In getTagsofCategoriesInView(v, New List(Of Category) From {wallCat})
            tagged.Add(New mylinkedID(tg.GetTaggedReferences))
        Next

        Dim tagMd As TagMode = TagMode.TM_ADDBY_CATEGORY
        Dim multiCatTagFam As FamilySymbol = Nothing
        Dim tgNameSplit() As String = multiCatTagName.Split(":"c)
        If tgNameSplit.Length > 1 AndAlso Not tgNameSplit(0).Equals("<None>") Then
            multiCatTagFam = Utils.getFamilybyNameandType(tgNameSplit(0), tgNameSplit(1), False, True)
            If multiCatTagFam IsNot Nothing Then tagMd = TagMode.TM_ADDBY_MULTICATEGORY
        End If

        Dim tagLog As String = ""
        Dim startTrans As Boolean = Not v.Document.IsModifiable
        Dim t As New Transaction(v.Document, "Placing Wall Tags")
        If startTrans Then t.Start()
        For i As Integer = 0 To walls.Count - 1
            Dim w As Wall = TryCast(walls(i), Wall)
            If w Is Nothing Then Continue For
            Dim ref As Reference = Nothing
            If i < refs.Count Then ref = refs(i)
            Dim isLinked As Boolean = w.Document.PathName <> v.Document.PathName
            Dim id As mylinkedID = If(ref IsNot Nothing, New mylinkedID(ref), New mylinkedID(w))
            If tagged.Any(Function(tg) tg.ElementId.IntegerValue = id.ElementId.IntegerValue) Then
                tagLog &= "Wall{Ignoring tagged item{" & w.Name & "}"
                Continue For
            End If
            Dim failure As String = ""
            Dim clash As Boolean = False
            Dim newTag As IndependentTag = CreateIndependentWallTag(w, v, v.Document, mytextOrigin, failure, tagRotation, wallCat, Nothing, False, clash, tagMd, -9999, clashD, If(isLinked, ref, Nothing), Nothing)
            If newTag Is Nothing Then
                tagLog &= "FAILED{Tag creation failed{" & w.Name & " " & failure & "}"
                Continue For
            End If
            If multiCatTagFam IsNot Nothing Then newTag.ChangeTypeId(multiCatTagFam.Id)
            newTag.HasLeader = withLeader
            If clash Then retTagClash = True
            tags.Add(newTag)
            tagLog &= "Wall{Created Tag{" & w.Name & "}"
        Next
        If startTrans Then t.Commit()
        If tagLog = "" Then tagLog = v.Name & "{No walls to tag}"
        Return tagLog
    End Function

End Class
