' Reads a Revit element's value by a field name and, when a new value is passed, writes it; the
' result is always a string. The sentinel "NotSet" in newValue means read only, and any other
' value is compared, written and read back, with retUpdated reporting whether the element really
' changed. A field is first matched to a built-in parameter, then to a list of alias names
' (element name, location, rotation, counts, layers, view properties, date parts and so on), and
' finally looked up by name on the instance and then on its type. A field of the form "A~B"
' follows an element-reference parameter A into the referenced element and reads or writes its
' field B there through a recursive call. Writes are refused on grouped elements when the
' parameter cannot vary by group, and failures give "Failed", "NotFound" or an empty string rather
' than an exception.
Option Explicit On
Option Infer Off
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI

Partial Public Class Utils


#Region "params"
    ''' <summary>
    ''' Because "NotSet" is the read-only sentinel, a parameter can never be set to that literal
    ''' text. For the caller to see retUpdated, the argument must be passed as a variable. Passing
    ''' doc has no effect, because it is replaced by the element's own document.
    ''' </summary>
    Shared Function GetSetParVal(ByRef elem As Element, ByVal field As String,
                       Optional newValue As String = "NotSet",
                       Optional NoOverwrite As Boolean = False,
                       Optional doc As Document = Nothing,
                       Optional NativeVal As Boolean = False,
                       Optional asYesNo() As String = Nothing,
                       Optional reportNotFound As Boolean = False,
                       Optional decimalPlaces As Integer = -1,
                       Optional ByRef retUpdated As Boolean = Nothing,
                        Optional ByVal asNumber As Boolean = False,
                        Optional ByVal marksFilterRule As String = Nothing,
                        Optional ByVal ignoreGroupIssues As Boolean = False,
                        Optional ByVal withUnits As Boolean = False) As String

        ' A blank field returns Nothing, not "" or "NotFound", so callers must allow for a null
        ' result.
        If String.IsNullOrWhiteSpace(field) Then Return Nothing

        Dim answer As String = Nothing
        Dim param As Parameter = Nothing
        Dim secondaryField As String = Nothing
        ' "A~B" gives field "A" and secondaryField "B". Any part after the second tilde is
        ' dropped. The secondary field is used only when A turns out to be an ElementId parameter.
        If field.Contains("~") Then
            Dim varr() As String = field.Split("~"c)
            field = varr(0)
            secondaryField = varr(1)
        End If
        ' This is reset before any lookup, so each early return reports False unless a write below
        ' succeeds.
        retUpdated = False


        ' The element's own document always replaces any document the caller passed, and the
        ' recursive calls pass this one on.
        doc = elem.Document
        field = stripQuote(field)
        Dim strValue As String = ""
        answer = ""


        ' paramName is used only as a flag. When it is non-Nothing, the built-in parameter found
        ' here is used directly and the alias list below is skipped.
        Dim builtinParam As Parameter = getHoriVertParameter(field, elem)
        Dim paramName As String = Nothing

        If builtinParam IsNot Nothing Then
            ' If the found parameter's definition name differs from the requested field, the
            ' built-in id is taken without a Try.
            If Not builtinParam.Definition.Name.Equals(field) Then
                paramName = CStr(CInt(TryCast(builtinParam.Definition, InternalDefinition).BuiltInParameter))
            Else
                ' If the name matches exactly, "area type" and "view scale" are left Nothing on
                ' purpose so that their alias cases below handle them. A parameter whose
                ' definition is not an InternalDefinition makes TryCast give Nothing, the access
                ' throws and is swallowed, and the field then goes on to the alias and name
                ' lookups.
                If builtinParam.Definition.Name.Equals(field) AndAlso
                    Not field.ToLower.Equals("area type") AndAlso
                    Not field.ToLower.Equals("view scale") Then
                    Try
                        paramName = CStr(CInt(TryCast(builtinParam.Definition, InternalDefinition).BuiltInParameter))
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If

        ' In the alias list, a case that returns ends the call. A case that hits Exit Select, or
        ' ends without a Return, falls through to the general lookup by name, using the field as
        ' it stands then.
        If paramName Is Nothing Then
            If reportNotFound Then answer = "NotFound"
            ' The default Yes/No labels "0" and "1" are applied only on this path. For a field
            ' resolved as a built-in parameter, asYesNo stays as passed, and if it is Nothing no
            ' Yes/No relabelling happens later.
            If asYesNo Is Nothing Then asYesNo = {"0", "1"}

            'support old parameter name on views.
            If field.IndexOf("Scale Value") = 0 Then
                field = "viewscale"
            End If


            'aliases for built in parameters.
            Select Case field.ToLower
                ' If the element really has a parameter called "name", that parameter is read or
                ' written through the general lookup instead of the element name.
                Case "name"
                    'this is the element name and not the name parameter.
                    If chkParExists(elem, "name") Then Exit Select

                    ' On a read, rooms use ROOM_NAME. Other elements use a "Name" parameter when
                    ' myParameter finds one, and otherwise Element.Name.
                    If newValue = "NotSet" Then
                        'if it is a view then they want the view name parameter.
                        If elem IsNot Nothing Then
                            Dim theRoom As Room = TryCast(elem, Room)
                            If theRoom Is Nothing Then
                                Dim locName As Parameter = myParameter(elem, "Name")
                                If locName IsNot Nothing Then
                                    answer = locName.AsString
                                Else
                                    answer = elem.Name
                                End If
                            Else
                                answer = theRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString
                            End If

                        ElseIf reportNotFound Then
                            answer = "NotFound"
                        Else
                            answer = ""
                        End If
                    Else
                        'assign the value provided.
                        Dim theRoom As Room = TryCast(elem, Room)
                        ' On a write, retUpdated is set True when the value differs. It is cleared
                        ' again if the value read back after the Set does not equal newValue, so a
                        ' silently rejected or throwing Set reports no change. The stored value is
                        ' returned in either case.
                        If theRoom IsNot Nothing Then
                            Try
                                If theRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString <> newValue Then
                                    retUpdated = True
                                End If
                                theRoom.Parameter(BuiltInParameter.ROOM_NAME).Set(newValue)
                            Catch ex As Exception
                            End Try
                            If theRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString <> newValue Then
                                retUpdated = False
                            End If
                            answer = theRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString
                        Else
                            Try
                                If elem.Name <> newValue Then retUpdated = True
                                elem.Name = newValue
                            Catch ex As Exception
                            End Try
                            If elem.Name <> newValue Then
                                retUpdated = False
                            End If
                            answer = elem.Name
                        End If
                    End If
                    Return answer
                Case "designoption", "design option"
                    answer = myDesignOptionName(elem)
                    Return answer
                ' A write happens only for a non-blank value. A blank or "NotSet" value leaves
                ' this case without returning and falls through to the general lookup. If the
                ' rename throws, the current name is returned and retUpdated is False.
                Case "rename"
                    Try
                        If newValue <> "NotSet" And Not String.IsNullOrWhiteSpace(newValue) Then
                            elem.Name = newValue
                            retUpdated = True
                            answer = newValue
                            Return answer
                        End If
                    Catch ex As Exception
                        retUpdated = False
                        answer = elem.Name
                        Return answer
                    End Try
                Case "uniqueid"
                    answer = elem.UniqueId
                    Return answer
                Case "id"
                    ' The result is the numeric id as text, for example "12345".
                    answer = elem.Id.IntegerValue.ToString
                    Return answer
                ' This is read only; "NotSet" is passed so that the family name is never changed.
                ' The result has the form "FamilyName: TypeName".
                Case "family and type"
                    answer = myGetFamilyName(elem, "NotSet", False) & ": " & elem.Name
                    Return answer

                Case "family", "family name", "type"
                    ' Any write for these three fields is left to myGetFamilyName, which gets the
                    ' same newValue and retUpdated.
                    answer = myGetFamilyName(elem, newValue, retUpdated)
                    Return answer

                Case "host id"
                    ' An element that is not a hosted family instance is not answered here and
                    ' falls through to the general lookup.
                    Dim theFam As FamilyInstance = TryCast(elem, FamilyInstance)
                    If theFam IsNot Nothing AndAlso Not theFam.Host Is Nothing Then
                        answer = theFam.Host.Id.IntegerValue.ToString
                        Return answer
                    End If
                Case "type id"
                    answer = elem.GetTypeId.ToString
                    Return answer
                Case "type mark"
                    'Little different here as the type mark is a parameter of the Type 
                    'and not of the instance.  Doesn't allow to set type mark though. That would set it for 
                    'the whole familytype.
                    'This is for output only!
                    If newValue <> "NotSet" Then Exit Select
                    ' When the element is itself a type, its own "Type Mark" is read. A missing
                    ' parameter gives "".
                    Dim elemType As ElementType = TryCast(elem, ElementType)
                    If elemType IsNot Nothing Then
                        Dim txs As Parameter = myParameter(elemType, "Type Mark")
                        If txs IsNot Nothing Then answer = txs.AsString() Else answer = ""
                    Else
                        ' For an instance, the mark comes from its type element. The result is ""
                        ' when the element has no type, and "Not found" when the type id resolves
                        ' to nothing.
                        Dim eType As ElementId = elem.GetTypeId()
                        Dim elemtp As ElementType
                        If eType <> ElementId.InvalidElementId Then
                            elemtp = CType(elem.Document.GetElement(eType), ElementType)
                            If elemtp IsNot Nothing Then
                                Dim txp As Parameter = myParameter(elemtp, "Type Mark")
                                If txp IsNot Nothing Then answer = txp.AsString() Else answer = ""
                            Else
                                answer = "Not found"
                            End If
                        Else
                            answer = ""
                        End If
                    End If
                    Return answer

                Case "type name", "typename"
                    'Little different here as the type name is a parameter of the Type 
                    'and not of the instance.  Doesn't allow to set type mark though. That would set it for 
                    'the whole familytype.
                    'This is for output only!
                    If newValue <> "NotSet" Then Exit Select
                    If TypeOf (elem) Is ElementType Then
                        answer = elem.Name.ToString
                    Else
                        Dim eType As ElementId = elem.GetTypeId()
                        Dim elemtp As ElementType
                        If eType <> ElementId.InvalidElementId Then
                            elemtp = CType(elem.Document.GetElement(eType), ElementType)
                            If elemtp IsNot Nothing Then
                                answer = elemtp.Name
                            Else
                                answer = "Not found"
                            End If
                        Else
                            answer = ""
                        End If
                    End If
                    Return answer
                Case "category"
                    ' Elements without a category fall through to the general lookup.
                    If elem.Category Is Nothing Then Exit Select
                    answer = elem.Category.Name
                    Return answer
                Case "location"
                    Dim locPoint As LocationPoint
                    ' The read result is "x,y,z", formatted by strXYZfull with comma separators.
                    ' Elements without a point location skip this and are handled below.
                    If newValue = "NotSet" Then
                        'Output location for the list. could add more here.
                        locPoint = TryCast(elem.Location, LocationPoint)
                        If locPoint IsNot Nothing Then
                            answer = strXYZfull(locPoint.Point, False, False, ",")
                            Return answer
                        End If
                    End If
                    locPoint = TryCast(elem.Location, LocationPoint)
                    If locPoint Is Nothing Then Exit Select
                    Dim loc As XYZ = locPoint.Point
                    ' Each comma-separated part is converted from project units to native units.
                    ' Exactly three parts are expected: for example "10,20,0" becomes a point
                    ' whose coordinates are those three values in native units.
                    Dim newLoc() As String = newValue.Split(","c)
                    Dim ub As Integer = newLoc.GetUpperBound(0)
                    For ctr As Integer = 0 To ub
                        newLoc(ctr) = unitsProjtoNative(newLoc(ctr), Nothing)
                    Next
                    Dim newLocXYZ As XYZ = New XYZ(CDbl(newLoc(0)), CDbl(newLoc(1)), CDbl(newLoc(2)))
                    ' The element is moved by the difference vector only if the target is more
                    ' than 0.00001 away. Smaller differences count as no change and retUpdated
                    ' stays False.
                    If XYZMath.FindDistance(loc, newLocXYZ, False) > 0.00001 Then
                        Dim inMoved As Boolean = elem.Location.Move(newLocXYZ.Subtract(loc))
                        retUpdated = True
                        If Not inMoved Then
                            MsgBox("Move has failed for item " & elem.Name & " : New Value" & newValue)
                            retUpdated = False
                        End If

                    End If
                    ' The location is read back after the move, so the returned text shows where
                    ' the element actually is.
                    locPoint = CType(elem.Location, LocationPoint)
                    answer = strXYZfull(locPoint.Point, False, False, ",")
                    Return answer
                Case "room"
                    ' Non-family-instances return Nothing. Instances with no room found fall
                    ' through to the general lookup. The same pattern applies to "roomnumber"
                    ' below.
                    Dim scheduleInstance As FamilyInstance = TryCast(elem, FamilyInstance)
                    If scheduleInstance IsNot Nothing Then
                        Dim theRoom As Room = scheduleInstance.myGetRoom(ExtensionsModule.roomType.Room, False, True)
                        If theRoom IsNot Nothing Then
                            answer = theRoom.Name
                        Else
                            Exit Select
                        End If
                    Else
                        answer = Nothing
                    End If
                    Return answer
                Case "roomnumber"
                    Dim scheduleInstance As FamilyInstance = TryCast(elem, FamilyInstance)
                    If scheduleInstance IsNot Nothing Then
                        Dim theRoom As Room = scheduleInstance.myGetRoom(ExtensionsModule.roomType.Room, False, True)
                        If theRoom IsNot Nothing Then
                            answer = theRoom.Number
                        Else
                            Exit Select
                        End If
                    Else
                        answer = Nothing
                    End If
                    Return answer
                Case "axis"
                    Dim locCurve As LocationCurve = TryCast(elem.Location, LocationCurve)
                    If locCurve IsNot Nothing Then
                        ' The result is the curve's two end points, each as "x,y,z", joined by a
                        ' colon. Elements without a curve location fall through.
                        answer = strXYZfull(locCurve.Curve.GetEndPoint(0), False, False, ",") & ":" & strXYZfull(locCurve.Curve.GetEndPoint(1), False, False, ",")
                    Else
                        Exit Select
                    End If
                    Return answer
                Case "rotation"
                    Dim locationPt As LocationPoint
                    If newValue = "NotSet" Then
                        retUpdated = False

                        locationPt = TryCast(elem.Location, LocationPoint)
                        If locationPt IsNot Nothing Then
                            Try
                                ' Rotation is given in the project's angle units. If this throws,
                                ' an annotation symbol reports the angle of its HandOrientation
                                ' vector, and any other element reports "0".
                                answer = unitsNativetoProj(locationPt.Rotation.ToString, SpecTypeId.Angle, True, True, Nothing)
                            Catch ex As Exception
                                Dim dimensionOrTagOnly As AnnotationSymbol = TryCast(elem, AnnotationSymbol)
                                If dimensionOrTagOnly Is Nothing Then
                                    answer = "0"
                                Else
                                    Dim theDimOrTagHO As XYZ = dimensionOrTagOnly.HandOrientation
                                    answer = XYZMath.vectorToAngle(theDimOrTagHO, False, False, False, Nothing, False)
                                End If
                            End Try
                            Return answer
                        End If
                    End If
                    ' The write path needs a point location; anything else falls through to the
                    ' general lookup.
                    locationPt = TryCast(elem.Location, LocationPoint)
                    If locationPt Is Nothing Then
                        Exit Select
                    End If

                    Dim loc As XYZ = locationPt.Point
                    ' The rotation axis is a vertical line through the location point (the point
                    ' raised 10 in Z), so rotation is in the XY plane.
                    Dim endLoc As XYZ = New XYZ(locationPt.Point.X, locationPt.Point.Y, locationPt.Point.Z + 10)
                    Dim yLine As Line = Line.CreateBound(loc, endLoc)
                    Dim dimensionOrTag As AnnotationSymbol = TryCast(elem, AnnotationSymbol)
                    If dimensionOrTag Is Nothing Then
                        Dim curAngle As Double = locationPt.Rotation
                        Dim newAngle As String = unitsProjtoNative(newValue, SpecTypeId.Angle)
                        ' The element is rotated only by the difference between the new and
                        ' current angle, and only if that difference exceeds 0.00001. For example,
                        ' a current angle of 0.5 and a target of 0.75 in native units rotate it by
                        ' 0.25.
                        If Math.Abs((curAngle) - CDbl(newAngle)) > 0.00001 Then
                            Dim rot As Boolean = elem.Location.Rotate(yLine, (CDbl(newAngle) - curAngle))
                            If Not rot Then
                                MsgBox("Rotation has failed for item " & elem.Name & " : New Value" & newValue)
                                retUpdated = False
                            Else
                                retUpdated = True
                            End If
                        End If
                        locationPt = CType(elem.Location, LocationPoint)
                        answer = unitsNativetoProj(locationPt.Rotation.ToString, SpecTypeId.Angle, True, True, Nothing)
                    Else
                        ' Annotation symbols take their current angle from HandOrientation,
                        ' converted from degrees to radians, rather than from the location point.
                        ' Their result is also read back from HandOrientation.
                        Dim currentAngle As Double = deg2rad(CDbl(XYZMath.vectorToAngle(dimensionOrTag.HandOrientation, False, False, False, Nothing, False)))
                        Dim newAngle As String = unitsProjtoNative(newValue, SpecTypeId.Angle)
                        If Math.Abs(currentAngle - CDbl(newAngle)) > 0.00001 Then
                            Dim rot As Boolean = elem.Location.Rotate(yLine, CDbl(newAngle) - currentAngle)
                            If Not rot Then
                                MsgBox("Rotation has failed for item " & elem.Name & " : New Value" & newValue)
                                retUpdated = False
                            Else
                                retUpdated = True
                            End If

                        End If
                        locationPt = CType(elem.Location, LocationPoint)
                        answer = XYZMath.vectorToAngle(dimensionOrTag.HandOrientation, False, False, False, Nothing, False)
                    End If
                    Return answer


                Case "count"
                    ' Host-object types and family symbols are counted through
                    ' ARSchedule.familyCount, filtered by marksFilterRule. Any other element
                    ' counts as "1".
                    Dim hostObj As HostObjAttributes = TryCast(elem, HostObjAttributes)
                    Dim symbol As FamilySymbol
                    If hostObj IsNot Nothing Then
                        answer = ARSchedule.familyCount(hostObj, marksFilterRule).ToString
                    Else
                        symbol = TryCast(elem, FamilySymbol)
                        If Not symbol Is Nothing Then
                            answer = ARSchedule.familyCount(symbol, marksFilterRule).ToString
                        Else
                            answer = "1"
                        End If
                    End If
                    Return answer
                Case "marks"
                    Dim hostObj As HostObjAttributes = TryCast(elem, HostObjAttributes)
                    If hostObj IsNot Nothing Then
                        ' The two mark cases differ only in spacing around each slash: "A/B"
                        ' becomes "A/ B" here and "A / B" in "marksspace". Other elements fall
                        ' through.
                        answer = ARSchedule.familyMarks(hostObj, marksFilterRule).Replace("/", "/ ")

                    Else
                        Dim symbol As FamilySymbol = TryCast(elem, FamilySymbol)
                        If symbol IsNot Nothing Then
                            answer = ARSchedule.familyMarks(symbol, marksFilterRule).ToString.Replace("/", "/ ")
                        Else
                            Exit Select
                        End If
                    End If
                    Return answer
                Case "marksspace"
                    Dim hostObj As HostObjAttributes = TryCast(elem, HostObjAttributes)
                    If hostObj IsNot Nothing Then
                        answer = ARSchedule.familyMarks(hostObj, marksFilterRule).Replace("/", " / ")

                    Else
                        Dim symbol As FamilySymbol = TryCast(elem, FamilySymbol)
                        If symbol IsNot Nothing Then
                            answer = ARSchedule.familyMarks(symbol, marksFilterRule).ToString.Replace("/", " / ")
                        Else
                            Exit Select
                        End If
                    End If
                    Return answer

                Case "layers"

                    Dim thk As Double = 0
                    ' Non-host elements give "". Hosts without a compound structure give "No
                    ' Layers".
                    Dim wallFloorOrRoof As HostObjAttributes = TryCast(elem, HostObjAttributes)
                    If wallFloorOrRoof Is Nothing Then
                        answer = ""
                        Return answer
                    End If
                    If wallFloorOrRoof.GetCompoundStructure Is Nothing Then
                        answer = "No Layers"
                        Return answer
                    End If
                    Dim res As String = "", del As String = ","
                    ' Each layer becomes one line: a tab, the material name, the layer function
                    ' and the width in project units, separated by commas and ended by CRLF.
                    ' Widths are added up in native units, so layers of 0.5 and 0.25 give an
                    ' overall 0.75 before conversion.
                    For ctr As Integer = 0 To wallFloorOrRoof.GetCompoundStructure.GetLayers.Count - 1
                        ' A material id of -1 means the layer has no material of its own. The
                        ' material of the "Walls" category is shown instead, or "Not Known" if
                        ' that category has none.
                        If wallFloorOrRoof.GetCompoundStructure.GetMaterialId(ctr).IntegerValue = -1 Then
                            Dim rst As Category = getCat("Walls", "", Nothing, BuiltInCategory.INVALID)
                            Dim theMat As Material = rst.Material
                            If theMat IsNot Nothing Then
                                res &= Chr(9) & theMat.Name & del
                            Else
                                res &= Chr(9) & "Not Known" & del
                            End If
                        Else
                            res &= Chr(9) & getMatNamebyID(wallFloorOrRoof.GetCompoundStructure.GetMaterialId(ctr), Nothing) & del
                        End If
                        res &= wallFloorOrRoof.GetCompoundStructure.GetLayers.Item(ctr).Function.ToString & del
                        res &= unitsNativetoProjDisplay(CStr(wallFloorOrRoof.GetCompoundStructure.GetLayers().Item(ctr).Width), Nothing, decimalPlaces) & vbCrLf
                        thk += wallFloorOrRoof.GetCompoundStructure.GetLayers().Item(ctr).Width
                    Next
                    ' A final line with the total thickness closes the list, formatted with
                    ' decimalPlaces like the layer widths.
                    res &= Chr(9) & "Overall Thickness " & unitsNativetoProjDisplay(CStr(thk), Nothing, decimalPlaces)
                    answer = res
                    Return answer
                Case "transparency"
                    Dim mat As Material = TryCast(elem, Material)
                    ' Only Material elements are handled. Setting a value equal to the current
                    ' transparency falls through without a change.
                    If mat Is Nothing Then Exit Select
                    If newValue = "NotSet" Then
                        answer = CStr(mat.Transparency)
                        Return answer
                    Else
                        If mat.Transparency = CDbl(newValue) Then
                            Exit Select
                        Else
                            ' After a real change there is no Return, so the call goes on to the
                            ' general lookup for "transparency" to produce its result.
                            mat.Transparency = CInt(newValue)
                            retUpdated = True
                        End If
                    End If

                Case "function"
                    Dim hostObject As HostObjAttributes = TryCast(elem, HostObjAttributes)
                    If hostObject Is Nothing Then Exit Select
                    Dim theWall As WallType = TryCast(hostObject, WallType)
                    ' Only wall types are handled; other elements fall through.
                    If theWall Is Nothing Then Exit Select
                    If newValue = "NotSet" Then
                        ' The stored integer is mapped to a text: 0 Interior, 1 Exterior, 2
                        ' Foundation, 3 Retaining, 4 Soffit, 5 Core Shaft. Any other code gives
                        ' "Undefined".
                        Dim funct As Integer = theWall.Parameter(BuiltInParameter.FUNCTION_PARAM).AsInteger
                        Select Case funct
                            Case 0
                                answer = "Interior"
                            Case 1
                                answer = "Exterior"
                            Case 2
                                answer = "Foundation"
                            Case 3
                                answer = "Retaining"
                            Case 5
                                answer = "Core Shaft"
                            Case 4
                                answer = "Soffit"
                            Case Else
                                answer = "Undefined"

                        End Select
                    Else
                        Dim oldFunct As Integer = theWall.Parameter(BuiltInParameter.FUNCTION_PARAM).AsInteger
                        Dim newFunct As Integer = -1
                        Dim answerString As String = Nothing
                        ' Text that is not recognized keeps the old code, so nothing is written,
                        ' and the answer is "Undefined".
                        Select Case newValue.ToLower
                            Case "interior"
                                newFunct = 0
                                answerString = "Interior"
                            Case "exterior"
                                newFunct = 1
                                answerString = "Exterior"
                            Case "foundation"
                                newFunct = 2
                                answerString = "Foundation"
                            Case "retaining"
                                newFunct = 3
                                answerString = "Retaining"
                            Case "core shaft"
                                newFunct = 5
                                answerString = "Core Shaft"
                            Case "soffit"
                                newFunct = 4
                                answerString = "Soffit"
                            Case Else
                                newFunct = oldFunct
                                answerString = "Undefined"

                        End Select
                        If newFunct <> oldFunct Then
                            theWall.Parameter(BuiltInParameter.FUNCTION_PARAM).Set(newFunct)
                            retUpdated = True
                        End If
                        answer = answerString
                    End If
                    Return answer
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
                Case "property set name"
                    ' Forcing the sentinel makes this field read only. With no Return, it
                    ' continues into the general lookup.
                    newValue = "NotSet"
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
                Case "viewtype", "view type"
                    ' The view cases return Nothing for elements that are not views. "viewscale"
                    ' gives the integer scale denominator as text.
                    Dim theView As View = TryCast(elem, View)
                    If theView IsNot Nothing Then
                        Dim scale As ViewType = theView.ViewType
                        answer = scale.ToString
                    Else
                        answer = Nothing
                    End If
                    Return answer
                Case "viewscale", "view scale"
                    Dim theView As View = TryCast(elem, View)
                    If theView IsNot Nothing Then
                        Dim scale As Integer = theView.Scale
                        answer = scale.ToString
                    Else
                        answer = Nothing
                    End If
                    Return answer


                Case "viewname", "view name"
                    Dim theView As View = TryCast(elem, View)
                    If theView IsNot Nothing Then
                        Dim scale As String = theView.Name.ToString
                        answer = scale
                    Else
                        answer = Nothing
                    End If
                    Return answer
                Case "area type"
                    ' Non-area elements return Nothing.
                    Dim areaElement As Area = TryCast(elem, Area)
                    If areaElement IsNot Nothing Then
                        answer = areaElement.Parameter(BuiltInParameter.AREA_TYPE_TEXT).AsString
                    Else
                        answer = Nothing
                    End If
                    Return answer
                Case "filename"
                    ' The result is taken from the path of the element's document using
                    ' getFileNameOrPath.
                    answer = getFileNameOrPath(elem.Document.PathName, False, True)
                    Return answer
                Case "sillheights"
                    If TypeOf (elem) Is FamilySymbol Then
                        ' Only family symbols get sill heights. Anything else returns a fixed
                        ' message instead of an empty string.
                        answer = ARSchedule.familySillHeights(CType(elem, FamilySymbol), False)
                    Else
                        answer = "Sill Heights not appropriate"
                    End If
                    Return answer
                Case "level"
                    ' Elements without a level return "NA" instead of "" or "NotFound".
                    If Not elem.LevelId.Equals(ElementId.InvalidElementId) Then
                        answer = myGetElement(elem.LevelId, elem.Document).Name
                    Else
                        answer = "NA"
                    End If
                    Return answer
                Case "text"
                    Dim t As TextNote = TryCast(elem, TextNote)
                    ' Non-text-notes fall through. A write sets the note text and always reports
                    ' an update, even when the text was already the same.
                    If t Is Nothing Then Exit Select
                    If newValue <> "NotSet" Then
                        t.Text = newValue
                        retUpdated = True
                        answer = newValue
                    Else
                        answer = t.Text
                    End If
                    Return answer

                Case "day"
                    ' Day and month are numbers turned into strings by implicit conversion,
                    ' without a leading zero.
                    answer = Date.Now.Day
                    Return answer
                Case "month"
                    answer = Date.Now.Month
                    Return answer
                Case "year", "yyyy"
                    answer = CStr(Date.Now.Year)
                    Return answer

                Case "yy"
                    ' The two-digit year is the four-digit year minus 2000.
                    answer = CStr(Date.Now.Year - 2000)
                    Return answer

                Case "vbcr", "vbcrlf"
                    answer = vbCrLf
                    Return answer
            End Select
        End If

        'general case for any other currently unsupported type.
        Try
            ' Instance parameters are searched by name first. If the name is not found there, a
            ' non-type element falls back to its type element.
            If paramName Is Nothing Then
                'first looking at instance parameters.
                If elem.ParametersMap.Contains(field) Then
                    param = elem.ParametersMap.Item(field)
                Else
                    Dim elemType As ElementType = TryCast(elem, ElementType)
                    If elemType Is Nothing Then
                        'then type parameters 
                        elemType = CType(myGetElement(elem.GetTypeId(), Nothing), ElementType)
                        If elemType IsNot Nothing Then
                            If chkParExists(elemType, field) Then
                                ' The recursion works on the type element, so a write changes the
                                ' value for every instance of that type. marksFilterRule and
                                ' ignoreGroupIssues are not passed on; their defaults are used.
                                Return GetSetParVal(elemType, field, newValue, NoOverwrite, doc, NativeVal, asYesNo, reportNotFound, decimalPlaces, retUpdated, asNumber, Nothing, False, withUnits)
                            End If
                        End If
                    End If
                    ' This is reached when neither the instance nor its type has the field, and
                    ' also for an element that is itself a type but lacks the field.
                    If reportNotFound Then Return "NotFound"
                    Return ""
                End If
            Else
                param = builtinParam
            End If

        Catch ivVn As System.InvalidOperationException
            ' Lookup errors are logged and reported like a missing parameter, never rethrown.
            writelog("GetSetParVal 'elem.parametersmap.item(" & field & ")' has caused an exception." & ivVn.Message & vbCrLf & ivVn.StackTrace, "", False, False, False, False, Command.debugAr, False)
            If reportNotFound Then Return "NotFound"
            Return ""
        Catch exx As Exception
            writelog("GetSetParVal 'elem.parametersmap.item(" & field & ")' has caused an exception." & exx.Message & vbCrLf & exx.StackTrace, "", False, False, False, False, Command.debugAr, False)
            If reportNotFound Then Return "NotFound"
            Return ""

        End Try
        If param IsNot Nothing Then
            ' Parameters that should vary by group skip the group check entirely.
            If myChkParameterShouldVaryByGroup(param, Nothing) Then
                ignoreGroupIssues = True
            End If
            ' The check applies only to writes. A grouped element whose parameter cannot vary by
            ' group gets this message back instead of a value, and nothing is written.
            If Not ignoreGroupIssues AndAlso newValue <> "NotSet" Then
                If myBelongsToGroup(elem) Then
                    Dim canVaryInGroup As Boolean = myChkParameterCanVaryByGroup(param, Nothing)
                    If Not canVaryInGroup Then
                        'disallow setting parameters on elements that belong to a group.
                        Return "Unable to update element belonging to group with non variable parameter"
                    End If
                End If
            End If

            Select Case param.StorageType
                Case StorageType.Double
                    ' With withUnits, the display string with units is returned at once (or "0" if
                    ' there is none), so no write happens on this path.
                    If withUnits Then
                        answer = param.AsValueString
                        If answer Is Nothing Then
                            answer = "0"
                        End If
                        Return answer
                    End If

                    ' By default the value is shown as Revit formats it, falling back to the raw
                    ' native number. asNumber or decimalPlaces switch to conversion through
                    ' unitsNativetoProj.
                    If Not asNumber And decimalPlaces = -1 Then
                        strValue = param.AsValueString()
                        If strValue Is Nothing Then
                            strValue = CStr(param.AsDouble) 'This was the default unit for most parameters pre 2021.
                        End If
                    Else
                        ' Rounding is skipped when the converted text contains quote marks, such
                        ' as feet-and-inches values, because FormatNumber cannot parse them.
                        If decimalPlaces = -1 Then
                            strValue = unitsNativetoProj(param.AsDouble.ToString, Nothing, True, True, Nothing)
                        Else
                            strValue = unitsNativetoProj(param.AsDouble.ToString, Nothing, True, True, Nothing)
                            'If strValue ends in feet and inches then ftandinch will be True. 
                            'These cannot be formatted as a number. So we don't.
                            If Not myContainsQuotes(strValue) Then
                                strValue = FormatNumber(strValue, decimalPlaces)
                            End If
                        End If

                    End If

                    'set.
                    If Not NoOverwrite And strValue IsNot Nothing Then
                        ' NoOverwrite blocks both the write and the read-back below, so the value
                        ' formatted above is returned. Read-only parameters are never written.
                        If newValue <> "NotSet" And Not param.IsReadOnly Then
                            If strValue <> newValue Then
                                'test to see if they will come up equal after the change to decimal feet.
                                Dim sameValue As Boolean = False
                                ' The current and new texts are both converted to decimal feet.
                                ' Values within 0.0001 count as equal, so "1'-0"" and "1" do not
                                ' cause a write. If either text fails to convert, a write is
                                ' tried.
                                Try
                                    If Math.Abs(CDbl(feetToDecimalFeet(strValue)) - CDbl(feetToDecimalFeet(newValue))) < 0.0001 Then
                                        sameValue = True
                                    End If
                                Catch ex As Exception
                                End Try
                                If Not sameValue Then
                                    Try
                                        ' With NativeVal, newValue is a number in internal units
                                        ' and is set directly. Otherwise it is parsed as display
                                        ' text with commas removed, so "1,200" is passed as
                                        ' "1200".
                                        If NativeVal Then
                                            param.Set(CDbl(newValue))
                                        Else
                                            'this way is the proper way to do it.
                                            If Not param.SetValueString(newValue.Replace(",", "")) Then
                                                ' A rejected display string is logged, and Exit Try
                                                ' skips the line that sets retUpdated.
                                                writelog("Failed to setvaluestring for Double parameter using: " & newValue, "", False, False, False, False, False, False)
                                                Exit Try
                                            End If

                                        End If
                                        retUpdated = True
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If

                        ' The value is read again in the same format as on the read path, so the
                        ' answer shows what was actually stored. With NativeVal, it is the raw
                        ' internal number.
                        If NativeVal Then
                            strValue = CStr(param.AsDouble)
                        Else
                            If Not asNumber And decimalPlaces = -1 Then
                                'return number formatted as it would appear in the project.
                                strValue = param.AsValueString()
                                If strValue Is Nothing Then
                                    strValue = CStr(param.AsDouble)
                                End If
                            Else

                                If decimalPlaces = -1 Then
                                    strValue = unitsNativetoProj(param.AsDouble.ToString, Nothing, True, True, Nothing)
                                Else
                                    strValue = unitsNativetoProj(param.AsDouble.ToString, Nothing, True, True, Nothing)
                                    'If strValue ends in feet and inches then ftandinch will be True. 
                                    'These cannot be formatted as a number. So we don't.
                                    If Not myContainsQuotes(strValue) Then
                                        strValue = FormatNumber(strValue, decimalPlaces)
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case StorageType.ElementId
                    ' The id's integer value selects the path: positive values are element
                    ' references, -1 means no reference, and values below -1 are treated as
                    ' built-in category ids.
                    Dim id1 As ElementId = param.AsElementId()
                    Dim fieldElem As Element = Nothing
                    'want to display the name of the element.
                    If id1.IntegerValue >= -1 Then
                        Try

                            If id1.IntegerValue > -1 Then
                                'Its not one of the BuiltInCategories.
                                If secondaryField Is Nothing Then
                                    Dim theElement As Element = doc.GetElement(id1)
                                    ' For a field named "family", a reference to a family symbol
                                    ' shows its family's name. Other references show the
                                    ' referenced element's name.
                                    If field.ToLower.Equals("family") Then
                                        Dim theFamSymbol As FamilySymbol = TryCast(theElement, FamilySymbol)
                                        If theFamSymbol IsNot Nothing Then strValue = theFamSymbol.Family.Name
                                    Else
                                        strValue = doc.GetElement(id1).Name
                                    End If
                                Else
                                    'recurse 1 level deep.
                                    fieldElem = doc.GetElement(id1)

                                    ' The recursion reads or writes secondaryField on the
                                    ' referenced element. A newValue therefore goes to that
                                    ' element, not to this reference.
                                    strValue = GetSetParVal(fieldElem, secondaryField, newValue, NoOverwrite, doc, NativeVal, asYesNo, reportNotFound, decimalPlaces, retUpdated, asNumber, Nothing, False, False)

                                End If
                            Else
                                ' An empty reference (-1) reads as "".
                                strValue = ""
                            End If
                        Catch exy As Exception
                            writelog(exy.Message & exy.StackTrace, "", False, False, False, False, False, False)
                        End Try
                        ' The reference itself is changed only when no secondary field is used and
                        ' the new text differs from the referenced element's name.
                        If newValue <> "NotSet" And Not param.IsReadOnly And strValue <> newValue And secondaryField Is Nothing Then
                            ' Either "-1" or a blank value clears the reference to
                            ' InvalidElementId. If that fails, "Failed" is returned.
                            If newValue = "-1" OrElse String.IsNullOrWhiteSpace(newValue) Then
                                'Remove the reference.
                                Try
                                    param.Set(ElementId.InvalidElementId)
                                    strValue = ""
                                    retUpdated = True
                                Catch exx As Exception
                                    Return "Failed"
                                End Try
                            Else
                                'test to seeif we are setting it to the same value as it already has.
                                Dim testString As Element = doc.GetElement(id1)
                                'end test
                                'have to find the element that corresponds to the newValue and set.
                                Dim pid0 As ElementId = Nothing
                                ' The new value is resolved to a target element in this order:
                                ' numeric text as an element id, a material name for material
                                ' parameters, otherwise getsetElementIdbyTypeandName by name only.
                                If IsNumeric(newValue) Then
                                    Dim curElement As Element = myGetElement(New ElementId(CInt(newValue)), doc)
                                    If curElement IsNot Nothing Then
                                        pid0 = curElement.Id
                                    End If

                                ElseIf param.Definition.GetDataType.Equals(SpecTypeId.Reference.Material) Then
                                    Dim lmat As Material = getMatbyName(newValue, doc)
                                    If lmat IsNot Nothing Then
                                        pid0 = lmat.Id
                                    End If
                                Else

                                    pid0 = getsetElementIdbyTypeandName("", newValue, doc, False)
                                End If


                                Try
                                    ' If no target was found, or Set or the name lookup throws,
                                    ' "Failed" is returned. On success, the new target's name
                                    ' becomes the answer.
                                    param.Set(pid0)
                                    strValue = doc.GetElement(pid0).Name

                                    retUpdated = True
                                Catch ex As Exception
                                    Return "Failed"
                                End Try
                            End If
                        End If
                    Else
                        ' A negative id below -1 is answered with the matching category's name, or
                        ' the bare number when getCatbyID finds none.
                        Dim elemCat As Category = getCatbyID(id1.IntegerValue, doc)
                        If elemCat IsNot Nothing Then
                            answer = elemCat.Name
                            Return answer
                        Else
                            answer = id1.IntegerValue.ToString
                            Return answer

                        End If
                    End If
                Case StorageType.Integer
                    Dim output As Integer = param.AsInteger


                    ' Any integer parameter whose name contains "color" is shown as an RGB text
                    ' with ":" separators through Int2RGB, so it is compared in that form.
                    If InStr(LCase(param.Definition.Name), "color") Then
                        strValue = Int2RGB(CInt(param.AsInteger.ToString), ":", Nothing)
                    Else
                        strValue = param.AsInteger.ToString
                    End If
                    Dim newAndOriginalMeanTheSame As Boolean = False
                    ' For Yes/No parameters, texts with the same truth value (for example "1" and
                    ' whatever isTrue accepts as true) count as unchanged, so retUpdated is not
                    ' raised.
                    If param.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) Then
                        If isTrue(strValue) = isTrue(newValue) Then
                            newAndOriginalMeanTheSame = True
                        End If
                    End If

                    If newValue <> "NotSet" And Not param.IsReadOnly Then
                        If strValue <> newValue Then
                            ' A color value given with ":" or "_" separators is packed back into
                            ' one integer by RGB2Int.
                            If InStr(newValue, ":") > 0 And InStr(LCase(param.Definition.Name), "color") > 0 Then
                                param.Set(RGB2Int(newValue, ":"))
                            ElseIf InStr(newValue, "_") > 0 And InStr(LCase(param.Definition.Name), "color") > 0 Then
                                param.Set(RGB2Int(newValue, "_"))
                            Else
                                ' Text and Yes/No targets accept any value isTrue understands and
                                ' store 1 or 0. For example, a value isTrue reads as false is
                                ' stored as 0.
                                If param.Definition.GetDataType.Equals(SpecTypeId.String.Text) Or param.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) Then
                                    'It can take both yes/no equations and 0 and 1
                                    If isTrue(newValue) Then
                                        newValue = CStr(1)
                                    Else
                                        newValue = CStr(0)
                                    End If
                                    Try
                                        param.Set(CInt(newValue))
                                    Catch ex As Exception
                                        retUpdated = False
                                        Return "Failed"
                                    End Try
                                ElseIf IsNumeric(newValue) Then
                                    Try
                                        param.Set(CInt(newValue))
                                    Catch ex As Exception
                                        retUpdated = False
                                        Return "Failed"
                                    End Try
                                Else
                                    ' Non-numeric text for a plain integer is not written; it is
                                    ' marked as unchanged so that retUpdated stays False.
                                    Debug.Print("Failed attempt to set integer to:" & newValue)
                                    newAndOriginalMeanTheSame = True
                                End If
                            End If
                            ' After the write, the raw integer is read back as the result. For
                            ' color parameters this is the packed integer, not the RGB text.
                            output = param.AsInteger
                            strValue = output.ToString
                            If Not newAndOriginalMeanTheSame Then
                                retUpdated = True
                            End If
                        End If
                    End If

                    ' asYesNo(0) is the label for false and asYesNo(1) for true. Any value other
                    ' than 1 gets the false label, and a conversion error leaves the number as it
                    ' is.
                    If param.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) And asYesNo IsNot Nothing Then
                        Try
                            If CDbl(strValue) = 1 Then
                                'asyesno(0)=no asyesno(1)=yes
                                strValue = asYesNo(1)
                            Else
                                strValue = asYesNo(0)
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                Case StorageType.String
                    strValue = param.AsString

                    ' A null or whitespace-only string is normalized to "", so an empty parameter
                    ' compares as "".
                    If String.IsNullOrWhiteSpace(strValue) Then strValue = ""

                    ' For text, NoOverwrite still allows filling a parameter that is currently
                    ' empty; only non-empty text is protected.
                    If Not NoOverwrite Or strValue = "" Then
                        If newValue <> "NotSet" And Not param.IsReadOnly Then
                            If strValue <> newValue Then
                                Try
                                    ' Set returning False or throwing gives "Failed". Otherwise
                                    ' the new text is the answer and retUpdated is set True.
                                    If Not param.Set(newValue) Then
                                        Return "Failed"
                                    Else
                                        strValue = newValue
                                        retUpdated = True
                                    End If
                                Catch ex As Exception 'since I have noted that some failures can be simply ignored by moving on with the program.
                                    Return "Failed"
                                End Try
                            End If
                        End If
                    End If
                Case Else
                    ' Any other storage type reports a fixed message instead of a value.
                    strValue = "Unexposed parameter."

            End Select 'Case param.storageType
            answer = strValue
        Else
            ' A field that was matched by no alias and found no parameter ends here with
            ' "NotFound" or "", depending on reportNotFound.
            If reportNotFound Then
                answer = "NotFound"
            Else
                answer = ""
            End If

        End If
        Return answer
    End Function

#End Region 'Params
End Class
