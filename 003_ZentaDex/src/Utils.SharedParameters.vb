#Const DEBUG = True
Imports Autodesk.Revit.DB

Partial Public Class Utils

    Shared Function getSetParValMulti(ByRef e As Element _
                          , ByVal curPar As String _
                                       , Optional ByVal newValue As String = "NotSet" _
                                       , Optional ByVal NoOverwrite As Boolean = False _
                                       , Optional ByVal doc As Document = Nothing _
                                       , Optional ByVal NativeVal As Boolean = False _
                                       , Optional ByVal asYesNo As String() = Nothing _
                                       , Optional ByVal reportNotFound As Boolean = False _
                                       , Optional ByVal asNumber As Boolean = False _
                                       , Optional ByVal inRoom As Architecture.Room = Nothing _
                                       , Optional ByRef retUpdated As Boolean = False,
                                         Optional ByVal decimalplaces As Integer = 2,
                                         Optional ByVal marksFilter As String = Nothing,
                                         Optional ByVal withUnits As Boolean = False _
                                     ) As String

        Dim val As String
        Dim yn = {"N", "Y"}
        If curPar.LastIndexOf(":") <> curPar.IndexOf(":") Then
            Try
                Dim fmts = curPar.Split(":")(2).Split("\")
                yn(0) = fmts(1).Trim
                yn(1) = fmts(0).Trim
            Catch ex As Exception
                writelog("Conditional yes/no formatting error for " & curPar, "", False, False, False, False, False, False)
            End Try
        End If
        If curPar.ToLower = "level" Then  'special case if returning the level id
            Dim lvl As Autodesk.Revit.DB.Level = getLevelbyID(e.LevelId, e.Document)
            If lvl IsNot Nothing Then
                val = lvl.Name.ToString
            ElseIf inRoom IsNot Nothing Then
                val = getLevelbyID(inRoom.LevelId, inRoom.Document).Name.ToString
            ElseIf e.GetType.Equals(GetType(FamilyInstance)) Then
                Dim fam = TryCast(e, FamilyInstance)
                If fam Is Nothing And inRoom Is Nothing Then
                    val = ""
                Else
                    Dim rm As Architecture.Room
                    If fam IsNot Nothing Then
                        rm = myGetRoom(fam, roomType.Room, False, True)
                    Else
                        rm = inRoom
                    End If
                    If rm IsNot Nothing Then
                        val = rm.Level.Name.ToString
                    Else
                        val = ""
                    End If
                End If
            ElseIf e.GetType.Equals(GetType(AnnotationSymbol)) Then
                Dim ds = CType(e, AnnotationSymbol)                'Tag or other annotation
                val = "View: " & ds.Document.GetElement(ds.OwnerViewId).Name
            Else
                val = ""
            End If
        ElseIf curPar.ToLower.Contains("hosttype:") Then
            Dim param = curPar.Split(":")
            Dim famInst = TryCast(e, FamilyInstance)
            If famInst Is Nothing Then
                val = ""
            ElseIf TypeOf famInst.Host Is HostObject And famInst.SuperComponent Is Nothing Then
                Dim Hostobj = CType(famInst.Host, HostObject)
                Dim HostT = MYactiveDoc.doc.GetElement(Hostobj.GetTypeId)
                val = getSetParVal(HostT, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
            Else
                val = ""
            End If
        ElseIf curPar.ToLower.Contains("type:") Then
            'supercomponent added to deal with family in families issues
            Dim param = curPar.Split(":")
            Dim famInst = TryCast(e, FamilyInstance)
            If famInst IsNot Nothing Then
                If famInst.Symbol IsNot Nothing And famInst.SuperComponent Is Nothing And Not famInst.Symbol.Family.IsInPlace Then
                    With famInst
                        val = getSetParVal(.Symbol, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
                    End With
                Else
                    val = ""
                End If
            Else
                Dim hostobj = TryCast(e, HostObject)
                If hostobj Is Nothing Then
                    val = ""
                Else
                    Dim Ht = myGetElement(hostobj.GetTypeId, Nothing)
                    If Ht Is Nothing Then
                        val = ""
                    Else
                        val = getSetParVal(Ht, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
                    End If
                End If
            End If
        ElseIf curPar.ToLower.Contains("host:") Then
            Dim param = curPar.Split(":")
            Dim famInst = TryCast(e, FamilyInstance)
            If famInst Is Nothing Then
                val = ""
            ElseIf famInst.Host IsNot Nothing And famInst.SuperComponent Is Nothing Then
                val = getSetParVal(famInst.Host, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
            Else
                val = ""
            End If

        ElseIf curPar.ToLower.Contains("room:") Then
            Dim param = curPar.Split(":")
            Dim famInst = TryCast(e, FamilyInstance)
            If famInst Is Nothing And inRoom Is Nothing Then
                val = ""
            Else
                Dim rm As Architecture.Room
                If famInst IsNot Nothing Then
                    rm = myGetRoom(famInst, roomType.Room, False, True)
                Else
                    rm = inRoom
                End If
                If Not rm Is Nothing Then
                    val = getSetParVal(rm, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
                Else
                    val = ""
                End If
            End If
        ElseIf curPar.ToLower.Contains("project:") Then
            Dim param = curPar.Split(":")
            Dim famInst = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
            If Not famInst Is Nothing Then
                val = getSetParVal(famInst, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
            Else
                val = ""
            End If
        ElseIf curPar.ToLower.Contains("family:") Then
            Dim param = curPar.Split(":")
            Dim famSymbol = TryCast(e, FamilySymbol)
            If famSymbol IsNot Nothing Then
                With famSymbol
                    val = getSetParVal(.Family, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
                End With
            Else
                val = ""
            End If
        ElseIf curPar.ToLower.Contains("::") Then
            Dim param = curPar.Split(":")
            val = getSetParVal(e, param(0), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
        ElseIf curPar.Contains(":") Then
            Dim param = curPar.Split(":")
            Dim mat As Material = getMatbyName(getSetParVal(e, param(0), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), doc)
            If Not mat Is Nothing Then
                val = getSetParVal(mat, param(1), newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
            Else
                val = ""
            End If
        Else
            val = getSetParVal(e, curPar, newValue, NoOverwrite, doc, NativeVal, yn, reportNotFound, decimalplaces, retUpdated, asNumber, marksFilter, False, withUnits)
        End If
        Return val

    End Function
    Shared Function getSetParValMulti(ele As myFam,
                                      par As String,
                                      pars As List(Of String),
                                      rm As Architecture.Room,
                                      Optional ByVal withUnits As Boolean = False) As String
        Dim val As String
        Dim curParArray = par.Split(":")
        If curParArray.GetUpperBound(0) = 0 Then
            If Not pars.Contains(par) Then
                val = ""
            Else
                Dim val1 = ele.ParameterValues(pars.IndexOf(par))
                val = val1
            End If
        Else
            Select Case curParArray(0)  'see if the search pattern includes a prefix such as Type: or Room:
                Case "Type"
                    If Not pars.Contains(par) Then
                        val = ""
                    Else
                        Dim val1 = ele.ParameterValues(pars.IndexOf(par))
                        val = val1
                    End If

                Case "Room"
                    val = getSetParVal(rm, curParArray(1), "NotSet", True, Nothing, False, Nothing, False, -1, False, False, Nothing, False, withUnits)


                Case Else
                    val = ""
                    Debug.Print("Missing Par: " & myWrap(par, """", False, False))
            End Select
        End If
        Return val
    End Function
    Public Shared Function getsetProjectUnits(ByVal newUnits As String) As Boolean
        Select Case newUnits.ToLower
            Case "millimeters", "mm"
                Dim U = MYactiveDoc.doc.GetUnits()
                Dim formatOptions1 = New FormatOptions(UnitTypeId.Millimeters, SymbolTypeId.Mm)
                U.SetFormatOptions(SpecTypeId.Length, formatOptions1)
                MYactiveDoc.doc.SetUnits(U)
                Return True
            Case "feet"
                Dim U = MYactiveDoc.doc.GetUnits()
                Dim formatOptions1 = New FormatOptions(UnitTypeId.FeetFractionalInches)
                U.SetFormatOptions(SpecTypeId.Length, formatOptions1)
                MYactiveDoc.doc.SetUnits(U)
                Return True
            Case "feetdecimal"
                Dim U = MYactiveDoc.doc.GetUnits
                Dim formatOptions1 = New FormatOptions(UnitTypeId.Feet, SymbolTypeId.Ft)
                U.SetFormatOptions(SpecTypeId.Length, formatOptions1)
                MYactiveDoc.doc.SetUnits(U)
                Return True
            Case Else
                MsgBox("Unable to set units to " & newUnits)
                Return False
        End Select
    End Function
    Public Shared Function getsetProjectUnits(Optional specTypeIDasForgeID As ForgeTypeId = Nothing, Optional simple As Boolean = False) As String
        If specTypeIDasForgeID Is Nothing Then specTypeIDasForgeID = SpecTypeId.Length
        If specTypeIDasForgeID = SpecTypeId.Angle Then Return "DEGREES"
        Dim u = MYactiveDoc.doc.GetUnits()
        Dim fm1 = u.GetFormatOptions(specTypeIDasForgeID)
        Dim curUnits As ForgeTypeId = fm1.GetUnitTypeId
        Return myForgeasOldString(curUnits)
    End Function
    Shared Function getSetSaveToPath(Optional ByVal setPath As Boolean = False) As Boolean
        Dim saved As Boolean
        getSetStrVar("ZentaDex", Command.arSaveTo, "SaveTo", setPath, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\", False, Nothing)
        Return saved
    End Function
    Public Shared Function getsetViewbyID(ByVal vDI As String) As View
        Dim View As View
        If vDI.Length > 15 Then
            View = MYactiveDoc.doc.GetElement(vDI)
        Else
            View = MYactiveDoc.doc.GetElement(New ElementId(CInt(vDI)))
        End If
        Return View
    End Function
    Public Shared Function getsetWallType(ByVal WallTName As String _
                                            , ByRef doc As Document _
                                            , Optional ByVal anyWall As Boolean = False _
                                            , Optional ByVal wkind As WallKind = WallKind.Basic _
                                            , Optional ByVal maxLayers As Boolean = True _
                                            ) As WallType
        Dim Wtype As WallType = Nothing
        Dim bestFit As WallType
        Dim filterWt As New ElementClassFilter(GetType(WallType))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filterWt)
        Dim WallTs = collector.ToElements
        Dim i = 0
        For Each WT As WallType In WallTs
            If wkind = WT.Kind Then
                If Not WT.GetCompoundStructure Is Nothing Then
                    If WT.GetCompoundStructure.GetLayers.Count > i Then
                        bestFit = WT
                        i = WT.GetCompoundStructure.GetLayers.Count
                    End If
                Else
                    bestFit = WT
                End If
            End If

            If WT.Name = WallTName Then
                Wtype = WT
                Return Wtype
            End If
        Next
        If anyWall Then
            Wtype = bestFit
        Else
            Wtype = Nothing
        End If
        Return Wtype
    End Function
    Public Shared Function GetSharedBasePoint(Optional ByVal doc As Document = Nothing _
                                            , Optional ByRef app As Autodesk.Revit.ApplicationServices.Application = Nothing _
                                            ) As Element
        If doc Is Nothing Then doc = MYactiveDoc.doc
        If app Is Nothing Then app = MYactiveApp.app

        If Not doc.IsFamilyDocument Then

            Dim f As New ElementCategoryFilter(BuiltInCategory.OST_SharedBasePoint)

            Return (New FilteredElementCollector(doc)).WherePasses(f).ToElements.First
        End If
    End Function

    Public Shared Function getSharedParametersInFamily(localDoc As Document _
                                                        , Optional ByRef pl As List(Of FamilyParameter) = Nothing) As List(Of FamilyParameter)

        If pl Is Nothing Then pl = New List(Of FamilyParameter)
        If localDoc.IsFamilyDocument Then
            Dim fmParams As FamilyParameterSet = localDoc.FamilyManager.Parameters
            Dim tempDefOrder As New SortedList(Of String, String)
            For Each fp As FamilyParameter In fmParams
                If fp.IsShared Then
                    If Not myContainsSharedPar(pl, fp) Then pl.Add(fp)
                End If
            Next
        End If
        Return pl
    End Function

    Public Shared Function getSharedParametersInProject(localDoc As Document, Optional ByRef sharedParameters As List(Of Parameter) = Nothing, Optional name As String = Nothing) As List(Of Parameter)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If sharedParameters Is Nothing Then sharedParameters = New List(Of Parameter)

        If localDoc.IsFamilyDocument Then Return Nothing
        Dim pmap = localDoc.ParameterBindings
        Dim itor As DefinitionBindingMapIterator = pmap.ForwardIterator
        Dim pb As ProgressForm = progressBar(pmap.Size, "Finding Project Parameters", True)
        Dim bad As String = ""
        Do While itor.MoveNext
            Dim binding As ElementBinding = itor.Current
            Dim BtoI As String = ""
            If binding.GetType.ToString.Contains("stance") Then
                BtoI = "Instance"
            Else
                BtoI = "Type"
            End If
            Dim definition As InternalDefinition = itor.Key
            pb.label.Text = definition.Name
            pb.pBar.PerformStep()
            System.Windows.Forms.Application.DoEvents()

            Dim p As Parameter = Nothing
            If Not binding Is Nothing Then
                Dim catSet = binding.Categories
                For Each catX As Category In catSet
                    If p Is Nothing Then
                        Dim e As Element = Nothing
                        Dim Fltr = New ElementCategoryFilter(catX.Id)
                        Dim fec As New FilteredElementCollector(localDoc)

                        If BtoI = "Instance" Then
                            e = fec.WherePasses(Fltr).WhereElementIsNotElementType().FirstElement
                        Else
                            e = fec.WherePasses(Fltr).WhereElementIsElementType().FirstElement
                        End If

                        If Not e Is Nothing Then
                            p = e.Parameter(definition)
                            If p Is Nothing Then
                                If BtoI = "Instance" Then
                                    Dim ce = (fec.WherePasses(Fltr).WhereElementIsNotElementType().ToElements)
                                    For Each e In ce
                                        p = e.Parameter(definition)
                                        If Not p Is Nothing Then Exit For
                                    Next

                                Else
                                    Dim ce = (fec.WherePasses(Fltr).WhereElementIsElementType().ToElements)
                                    For Each e In ce
                                        p = e.Parameter(definition)
                                        If Not p Is Nothing Then Exit For
                                    Next

                                End If
                                If p Is Nothing Then
                                    bad &= "Failed Parameter Definition{" & definition.Name & "{" & myGetForgeName(definition.GetDataType, True) & "}"
                                    Continue Do
                                End If
                            End If
                            If p.IsShared Then
                                If Not myContainsSharedPar(sharedParameters, p) Then
                                    If String.IsNullOrWhiteSpace(name) OrElse p.Definition.Name.ToLower = name.ToLower Then
                                        sharedParameters.Add(p)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            If Abort Then
                pb.Close()
                Command.batchMode = False
                Return Nothing
            End If
        Loop
        pb.Close()
        Return sharedParameters

    End Function


    Public Shared Function getsharedparsastext(doc As Document _
                                             , Optional includeHeader As Boolean = False _
                                                     , Optional ByVal GROUPNumber As String = "1" _
                                             , Optional ByVal GROUPName As String = "Default" _
                                                     , Optional justHeader As Boolean = False) As String
        Dim resp As String = ""

        Dim head As String = "#This is a Revit shared parameter file." & vbNewLine
        head &= "#Do not edit manually." & vbNewLine
        head &= "*META" & vbTab & "VERSION" & vbTab & "MINVERSION" & vbNewLine
        head &= "META" & vbTab & "2" & vbTab & "1" & vbNewLine
        head &= "*GROUP" & vbTab & "ID" & vbTab & "NAME" & vbNewLine
        head &= "GROUP" & vbTab & GROUPNumber & vbTab & GROUPName & vbNewLine

        If justHeader Then Return head
        If Not doc.IsFamilyDocument Then

            Dim tSParams As List(Of Parameter) = Nothing
            getSharedParametersInProject(doc, tSParams, Nothing)
            tSParams.Sort(New parameterComparer)

            For Each PI As Parameter In tSParams
                resp &= "PARAM" & vbTab & PI.GUID.ToString & vbTab & PI.Definition.Name & vbTab & myGetCatalogLabel(PI.Definition.GetDataType).ToString & myRepeat(vbTab, 2) & GROUPNumber & vbTab & "1" & myRepeat(vbTab, 2) & "1" & vbNewLine
            Next

        Else

            Dim tSParams As List(Of FamilyParameter) = Nothing
            getSharedParametersInFamily(doc, tSParams)
            tSParams.Sort(New familyParameterComparer)
            For Each PI As FamilyParameter In tSParams
                resp &= "PARAM" & vbTab & PI.GUID.ToString & vbTab & PI.Definition.Name & vbTab & myGetForgeName(PI.Definition.GetDataType, True) & myRepeat(vbTab, 2) & GROUPNumber & vbTab & "1" & myRepeat(vbTab, 2) & "1" & vbNewLine
            Next

        End If

        If includeHeader Then Return head & resp
        Return resp

    End Function

    Public Shared Function getSharedParsFile(Optional ByVal localdoc As Document = Nothing,
                                             Optional ByVal silent As Boolean = False) As DefinitionFile
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Try
            Dim sharedParametersFile As DefinitionFile = localdoc.Application.OpenSharedParameterFile
            If sharedParametersFile Is Nothing Then
                If Not silent Then MsgBox("ZentaDex requires a Shared parameter File to be attached to your project")
                Return Nothing
            Else
                Return sharedParametersFile
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("ZentaDex requires a Shared parameter File to be attached to your project")
            Return Nothing
        End Try
    End Function

End Class
