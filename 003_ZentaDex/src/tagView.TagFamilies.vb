Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.ExtensibleStorage
#If REVIT2021 Then
Imports Autodesk.Revit.DB.Ifc
#End If


Partial Public Class tagView
	Implements IExternalCommand
#If False Then ' duplicate of tagView.tagViewClashDetect in TagView.vb (built there)
	Public Shared tagViewClashDetect As Boolean
#End If
	''' <summary>
	''' Tags all the given Categories of Elements in a given View
	'''Tags Model Elements present
	''' Room Tags placed if Room Elements present
	''' </summary>
	''' <param name="v">The View to Tag</param>
	''' <param name="cats">The Categories of families to tag</param>
	''' <param name="mytextOrigin">Location of tags start center,left,right of Elements </param>
	''' <param name="withLeader">arrow from Element to Tag</param>
	''' <param name="tagRotation">Tags Horizontal or Vertical</param>
	''' <param name="roomBorder">extent of room tag from boundary outside/inside/center of bounday</param>
	''' <param name="rmRef">An optional RoomReference for Single Room Tagging</param>
	Public Shared Function tagFamiliesinView(ByVal v As View, ByVal cats As List(Of Category), ByVal mytextOrigin As textOrigin, ByVal withLeader As Boolean, ByVal tagRotation As Utils.tagRot, ByVal roomBorder As Double, Optional ByVal rm As Room = Nothing, Optional ByRef retTagClash As Boolean = False, Optional multiCatTagName As String = "<None>", Optional ByVal clashD As Boolean = False, Optional ByVal ignoreRoomCount As Boolean = False, Optional ByVal subFams As Boolean = False, Optional ByVal includeLinks As Boolean = False, Optional ByVal rmRef As Reference = Nothing, Optional ByRef tags As List(Of IndependentTag) = Nothing) As String
		Dim retStr As String	'overall result
		Dim logStr As String = ""	'logstring for debug and testing in writelog
		Dim msgStr As String = ""
		If tags Is Nothing Then
			tags = New List(Of IndependentTag)
		End If
			Dim docs As List(Of Document) = Nothing
		If includeLinks Then
			docs = Utils.GetLinkedDocuments(v.Document, "")
			End If
		If v Is Nothing Then
			retStr = "No View specified for tagging}"
			Return retStr
		End If
		If cats Is Nothing OrElse cats.Count = 0 Then
			retStr = v.Name & "}" & "No Categories specified for tagging}" & msgStr
			Return retStr
		End If
		Dim tcats As New List(Of Category)
		'make new list so we don't damage our actual calling list
		For Each cat As Category In cats
			If Not cat Is Nothing Then
				'rooms no longer a category
				If cat.Id.IntegerValue <> -2000011 AndAlso cat.Id.IntegerValue <> -2000160 AndAlso cat.Id.IntegerValue <> -2000038 AndAlso cat.Id.IntegerValue <> -2000032 Then
					tcats.Add(cat)
				End If
			End If
		Next
		If tcats.Count = 0 Then Return ""
		cats = tcats
		Dim openTx As Transaction = Nothing
		With v
			Try
				tagViewClashDetect = clashD
				logStr &= "Processing " & v.Name & "}"
				logStr &= "Processing categories{" & myCatsAsString(tcats, "/") & "}"
				'
				'check for a section or elevation view to work with
				'
				Dim vFlat As Boolean = True
				If Not v.ViewType.Equals(ViewType.Section) And Not v.ViewType.Equals(ViewType.Elevation) Then vFlat = False
				Dim cSR As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
				Dim bb As BoundingBoxXYZ = v.CropBox
				Dim mp As XYZ = (bb.Max + bb.Min) / 2
				Dim mpjig As XYZ
				Dim pln As Plane
				Dim viewZ As Double
				Dim viewCurvelist As CurveLoop
				Dim viewPnt As XYZ
				Dim bbC As BoundingBoxXYZ
				'
				'get sketch plane to set elevation view tag z value
				'
				If Not vFlat Then	 '
					mpjig = New XYZ(mp.X, mp.Y, mySketchPlane(v, Nothing) + 1)
					bb.Transform.OfPoint(mpjig)
					viewZ = mySketchPlane(v, Nothing)
				Else
					If cSR.IsValidObject Then
						viewCurvelist = cSR.GetCropShape()(0)
						If Not viewCurvelist Is Nothing Then
							bbC = Utils.curveListasBoundingbox(faceUtils.curveloopAscurveList(viewCurvelist))
							viewZ = bbC.Min.Z
						Else
							Debug.Print(v.Name & " has no crop boundary")
							mpjig = New XYZ(mp.X, bb.Max.Y / 2, mp.Z)
							viewPnt = bb.Transform.OfPoint(mpjig) + v.ViewDirection.Negate * bb.Min.Z / 2
							viewZ = v.CropBox.Transform.OfPoint(v.CropBox.Min).Z
						End If
					Else
						mpjig = New XYZ(mp.X, bb.Max.Y / 2, mp.Z)
						viewPnt = bb.Transform.OfPoint(mpjig) + v.ViewDirection.Negate * bb.Min.Z / 2
						viewZ = v.CropBox.Transform.OfPoint(v.CropBox.Min).Z
					End If
				End If

				Dim vph As Phase = Utils.getPhaseByName(Utils.getPhaseNameByID(v.Parameter(BuiltInParameter.VIEW_PHASE).AsElementId, v.Document), v.Document)
				Dim rms As New List(Of Room)
				Dim refs As New List(Of Reference)
				If rm Is Nothing Then
					If vFlat Then
						Dim allRms As List(Of Element) = _
					UpdGetCatElementsinElevationView(v, rms, Utils.getCatbyID(BuiltInCategory.OST_Rooms, Nothing), subFams, includeLinks, refs, False, True, Nothing)
						For Each elRm As Element In allRms
							rms.Add(TryCast(elRm, Architecture.Room))
						Next
					Else
						Dim allRms As List(Of Element) = updGetCatElementsinPlanView(v, rms, Utils.getCatbyID(BuiltInCategory.OST_Rooms, Nothing), subFams, includeLinks, refs, False, True, Nothing)
						For Each elRm As Element In allRms
							rms.Add(TryCast(elRm, Architecture.Room))
						Next
					End If
				Else
					If rmRef Is Nothing Then
						rms.Add(rm)
						refs.Add(New Reference(rm))
					Else
						rms.Add(myGetElement(rmRef, Nothing))
						refs.Add(rmRef)
					End If
				End If
				If Not ignoreRoomCount And rms.Count = 0 Then
					logStr &= v.Name & "{Room(s) not found in this view{Tagging Skipped}"
					retStr = logStr
					Return retStr
				End If
				Dim tgs As List(Of IndependentTag) = getTagsofCategoriesInView(v, cats)
				Dim tgRefs As New List(Of mylinkedID)
				For Each tg As IndependentTag In tgs
					tgRefs.Add(New mylinkedID(tg.GetTaggedReferences))
				Next
				Dim stgs As List(Of SpatialElementTag) = getSpatialTagsofCategoriesInView(v, cats)
				For Each stg As SpatialElementTag In stgs
					Dim associatedSpace = getAssociatedSpace(stg, Nothing)
					If Not associatedSpace Is Nothing Then
						tgRefs.Add(New mylinkedID(associatedSpace))
					End If
				Next
				Dim multiCatTagFam As FamilySymbol = Nothing
				'multiCatTagName is type:famfilename
				Dim tgNameSplit() As String = multiCatTagName.Split(":"c)
				If Not tgNameSplit(0).Equals("<None>") Then
					multiCatTagFam = Utils.getFamilybyNameandType(tgNameSplit(0), tgNameSplit(1), False, True)
				End If
				'
				'WITH LEADER
				'
				If withLeader Then
					If Not cats Is Nothing Then
						''give all doors etc in the view
						Dim allFams As New List(Of FamilyInstance)
						Dim allRefs As New List(Of Reference)
						allFams = UpdGetMultiCatFamilyInstancesinView(v, rms, cats, subFams, includeLinks, allRefs, Nothing)
						Dim rmFams As New List(Of FamilyInstance)
						'
						'keep rms empty if not ignore room count,otherwise will get all families not just families in rooms
						'
						If Not ignoreRoomCount Then
							rmFams = UpdGetFamsInRoomsInView(v, rms, cats, subFams, includeLinks, allRefs)
						End If
						If (rmFams.Count = 0 Or ignoreRoomCount) AndAlso rm Is Nothing Then
							'if there are no rooms/spaces defined in the view
							For Each fam As FamilyInstance In allFams
								rmFams.Add(fam)
							Next
						End If
						'
						'TILL Now have existing tag/rm tags recorded in getTagsinView
						'Doors vs Rooms
						'if we ask for all families in the Doors category , we may include doors in the wall and floor categories
						'So we must check by category when tagging (Wall/floor hosts of doors) AND not category against Door Rooms
						'
						Dim famList As New List(Of FamilyInstance)
						For Each cat As Category In cats
							If Not cat Is Nothing Then
								Dim famListRm As List(Of FamilyInstance) = UpdGetCatFamilyInstancesinElevationView(v, rms, cat, subFams, includeLinks, allRefs)
								If famListRm.Count > 0 Then	 '
									For Each fam As FamilyInstance In famListRm
										If Not fam.Document.PathName = v.Document.PathName Then
											If Not myContainsID(tgRefs, fam, v.Document) Then
												famList.Add(fam)
											End If
										Else
											If Not myContainsID(tgRefs, fam, v.Document) Then
												famList.Add(fam)
											End If
										End If
									Next
								Else
									logStr &= v.Name & "{" & cat.Name & "{No families to tag}"
								End If
							End If
						Next
						If famList.Count = 0 Then
							retStr = logStr
							Return retStr
						End If
						Dim Mytrans As Transaction
						Dim trMod As Boolean = Not .Document.IsModifiable
						Mytrans = New Transaction(v.Document, "Placing Tags")
						openTx = Mytrans
						If trMod Then Mytrans.Start()
						Dim myMode As TagMode = TagMode.TM_ADDBY_CATEGORY
						If Not multiCatTagFam Is Nothing Then myMode = TagMode.TM_ADDBY_MULTICATEGORY
						Dim pnt As New XYZ, tg As IndependentTag = Nothing
						'
						'get dimensions of new tag
						'
						For Each tagRef As Reference In allRefs
							Dim fiEl As Element = myGetElement(tagRef, Nothing)
							Dim lI As RevitLinkInstance = myGetLinkInstance(tagRef)
							Dim lt As Transform = Transform.Identity
							If Not lI Is Nothing Then
								lt = lI.GetTransform
							End If
							' then there are rooms so we only want uintersected tags
							pnt = lt.OfPoint(myMidPoint(fiEl.BoundingBox(v)))
							If Not tg Is Nothing Then v.Document.Delete(tg.Id)
							tg = IndependentTag.Create(v.Document, v.Id, tagRef, False, myMode, TagOrientation.Horizontal, pnt)
							' do once only to establish type and width
							Dim tHeight As Double = myBBHeight(tg.BoundingBox(v), Not vFlat) * 1.05
							If Not tHeight = 0 Then Exit For
						Next
						'rotate new tag
						If Not tg Is Nothing Then myRotateTag(tg, tagRotation)
						If Not multiCatTagFam Is Nothing Then
							If Not tg Is Nothing Then tg.ChangeTypeId(multiCatTagFam.Id)
						End If
						If trMod Then
							Mytrans.Commit()
							Mytrans.Start()
						Else
							Utils.transStop(False, False, False)
							Utils.transStart("Placing Tags", False)
						End If
						' get tag height to reoffset any overlapping tags
						Dim tagh As Double = myBBHeight(tg.BoundingBox(v), Not vFlat) * 1.05
						Dim tagw As Double = myBBWidth(tg.BoundingBox(v), Not vFlat)
						v.Document.Delete(tg.Id)
						If trMod Then Mytrans.Commit()
						'place the tags and report on an updated list of famsinroom	'
						Dim leftFams As List(Of myFamilyInstanceforTags) = Nothing
						Dim rightFams As List(Of myFamilyInstanceforTags) = Nothing
						placetagsinArray(allRefs, v, tagh, leftFams, rightFams)	'
						If leftFams.Count + rightFams.Count > 0 Then
							'tagline direction changed for both sides of plan
							For side As Integer = 0 To 1
								Dim sideFams As List(Of myFamilyInstanceforTags) = leftFams
								Dim sideDir As XYZ = v.RightDirection.Negate
								If side = 1 Then
									sideFams = rightFams
									sideDir = v.RightDirection
								End If
								If sideFams.Count > 0 Then
									trMod = Not .Document.IsModifiable
									If trMod Then Mytrans.Start()
									For Each fami As myFamilyInstanceforTags In sideFams
										Dim fam As FamilyInstance = fami.familyInstance
										If Not myContainsID(tgRefs, fam, v.Document) Then
											Dim trLI As Transform = Transform.Identity
											Dim lI As RevitLinkInstance = myGetLinkInstance(fami.Reference)
											If Not lI Is Nothing Then trLI = lI.GetTransform
											Dim msg As String = ""
											Dim currP As Object = trLI.OfPoint(myMidPoint(fam.BoundingBox(v)))
											Dim newtag As IndependentTag = Nothing
											Try
												newtag = IndependentTag.Create(v.Document, v.Id, fami.Reference, True, myMode, TagOrientation.Horizontal, currP)
											Catch tagEx As Exception
												logStr &= tagEx.Message
											End Try
											If Not newtag Is Nothing Then
												myRotateTag(newtag, tagRotation)
												If Not multiCatTagFam Is Nothing AndAlso Not newtag Is Nothing Then
													newtag.ChangeTypeId(multiCatTagFam.Id)
												End If
												logStr &= fam.Symbol.Family.FamilyCategory.Name & "{Created Tag{}"
												newtag.TagHeadPosition = fami.tagPnt
												Dim tagPnt As XYZ = fami.tagPnt
												newtag.LeaderEndCondition = LeaderEndCondition.Free
												Dim elbowPnt As XYZ = tagPnt + sideDir * 0.2
												Dim taggedRef As Reference = newtag.GetTaggedReferences().First()
												newtag.SetLeaderElbow(taggedRef, elbowPnt)
												Dim headPnt As XYZ = tagPnt + sideDir * (myBBWidth(newtag.BoundingBox(v), False) / 2 + 0.2)
												newtag.TagHeadPosition = headPnt
												newtag.SetLeaderEnd(taggedRef, New XYZ(currP.x, currP.y, headPnt.Z))
												tags.Add(newtag)
											Else
												logStr &= fam.Symbol.Family.FamilyCategory.Name & "{" & msg & "}"
												If msg.Contains("side") Then
													Continue For
												Else
													Exit For
												End If
											End If
										Else
											logStr &= fam.Symbol.Family.FamilyCategory.Name & "{Ignoring tagged item}"
										End If
									Next
									If trMod Then Mytrans.Commit()
								End If
							Next
						Else
							logStr &= "{No families to tag}"
						End If
					End If
					retStr = logStr
					Return retStr
				Else
					'
					'WITHOUT LEADER
					'
					If Not cats Is Nothing Then
						''give all doors etc in the view
						Dim allFams As New List(Of FamilyInstance)
						Dim myAllRefs As New List(Of Reference)
						allFams = UpdGetMultiCatFamilyInstancesinView(v, rms, cats, subFams, includeLinks, myAllRefs, refs)
						If myAllRefs.Count > 0 Then
							'need to avoid multiple tag by Category??
							Dim trMod As Boolean = Not .Document.IsModifiable
							Dim tx As New Transaction(v.Document, "Placing Tags")
							openTx = tx
							If trMod Then tx.Start()
							Dim usedCats As New List(Of ElementId)
							For Each dr As Reference In myAllRefs
								Dim fam As FamilyInstance = myGetElement(dr, Nothing)
								Dim cat As Category = fam.Symbol.Family.FamilyCategory
								If Not myContainsElementID(usedCats, cat.Id) Then
									If Not myContainsRef(tgRefs, dr) Then
										Dim msg As String = ""
										Dim tagged As Boolean = False
										Dim myMode As TagMode = TagMode.TM_ADDBY_CATEGORY
										If Not multiCatTagFam Is Nothing Then myMode = TagMode.TM_ADDBY_MULTICATEGORY
										Dim noTagLoad As Boolean = False
										Dim newTg As IndependentTag = CreateIndependentTag(fam, v, v.Document, withLeader, mytextOrigin, msg, tagRotation, roomBorder, cats, rms, tx, trMod, allFams, tagged, myMode, viewZ, clashD, False, noTagLoad, dr)
										If noTagLoad = True Then
											usedCats.Add(cat.Id)
											logStr &= "WARNING{" & cat.Name & "{No tag loaded}"
											Continue For
										End If
										If Not multiCatTagFam Is Nothing Then
											If Not newTg Is Nothing Then newTg.ChangeTypeId(multiCatTagFam.Id)
										End If
										If tagged = True Then retTagClash = True
										If Not newTg Is Nothing Then
											Try
												tags.Add(newTg)
												logStr &= cat.Name & "{Created Tag{" & myIsNull(newTg.TagText, "Null") & "}"
											Catch
												logStr &= cat.Name & "{Created Tag}"
											End Try
										Else
											logStr &= cat.Name & "{" & msg & "}"
										End If
									Else
										logStr &= cat.Name & "{Ignoring tagged item}"
									End If
								End If
							Next
							If trMod Then tx.Commit()
						Else
							logStr &= myCatsAsString(cats, "/") & "{No families found to tag}"
						End If
					Else
						logStr &= "{No categories specified for tagging}"
					End If
				End If
				retStr = logStr & msgStr
			Catch ex As Exception
				If Not openTx Is Nothing Then
					If openTx.GetStatus() = TransactionStatus.Started Then openTx.RollBack()
					openTx.Dispose()
				End If
				retStr = logStr & "Failed in tagFamiliesinView{" & ex.Message & "}"
				MsgBox("Failed in tagFamiliesinView" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
				Utils.writelog("Failed in tagFamiliesinView" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
			End Try
		End With
		Return retStr
	End Function
	''' <summary>
	''' Puts Families in a List by Category in Rooms in the View
	''' </summary>
	''' <param name="v">The View being Processed</param>
	''' <param name="rms">The Rooms within the view</param>
	''' <param name="cats">Categories of Families to Collect</param>
	''' <returns>List of Family Instances</returns>
	''' <remarks></remarks>
	Public Shared Function UpdGetFamsInRoomsInView(ByVal v As View, ByVal rms As List(Of Room), ByVal cats As List(Of Category), Optional ByVal subFams As Boolean = False, Optional ByVal includeLinks As Boolean = False, Optional ByRef refLis As List(Of Reference) = Nothing) As List(Of FamilyInstance)
		Dim famsInRooms As New List(Of FamilyInstance)
		For Each cat As Category In cats
			If Not cat Is Nothing Then
				Dim famListRm As List(Of FamilyInstance) = UpdGetCatFamilyInstancesinElevationView(v, rms, cat, subFams, includeLinks, refLis)
				If famListRm.Count > 0 Then	 '
					For Each fam As FamilyInstance In famListRm
						famsInRooms.Add(fam)
					Next
				End If
			End If
		Next
		Return famsInRooms
	End Function
	Public Shared Function myComparisonofFamilyInstancesforTagging(ByVal x As myFamilyInstanceforTags, ByVal y As myFamilyInstanceforTags) As Integer
		If x Is Nothing Or y Is Nothing Then
			' We can't compare them.
			Return 0
			'if a.row>b.row Return 1
			'if a.row<b.row Return -1
			'if a.row,b.row,offset equal
			'if a.row=b.row and a.offset<b.offset return 1
			'If a.row=b.row and a.offset>b.offset return -1
		End If
		If x.CalcRow > y.CalcRow Then
			Return 1
		ElseIf x.CalcRow < y.CalcRow Then
			Return -1
		Else
			If x.Offset < y.Offset Then
				Return 1
			ElseIf y.Offset < x.Offset Then
				Return -1
			Else
				Return 0
			End If
		End If
	End Function
End Class
