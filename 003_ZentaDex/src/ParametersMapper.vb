' Revit external command that runs inside a family document and links the shared parameters of
' nested families to parameters of the host family. Execute checks the document type, then
' mapIPars collects shared, non-built-in parameters from the nested FamilyInstance elements. It
' keeps those accepted against the current shared parameter file, adds any missing ones to the
' host family through getAddSharedParametertoFamily, and associates each nested parameter with the
' host family parameter of the same name. Starting groups and values for new parameters are copied
' from the first nested element carrying the name, through getParGroup and getParVal. mapTypePars
' repeats the flow for FamilySymbol elements with type parameters, and everything reads the
' module-level MYactiveDoc and MYactiveFam documents, which must refer to the open family.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports System.IO

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every model change
''' below must sit between transStart and transStop calls.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(JournalingMode.UsingCommandData)>
Public Class ParametersMapper
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' All three return points give Succeeded, including the non-family case, so the user sees the
    ''' outcome only through the message box or the report.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim uiapp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document

        ' Runs before anything reads MYactiveDoc, which the family check and mapIPars both depend
        ' on.
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        ' Nested-family mapping needs a FamilyManager, which only a family document has, so a
        ' project file stops here with a message.
        If Not MYactiveDoc.doc.IsFamilyDocument Then
            MsgBox("Parameter assignment only works in family files")
            Return Result.Succeeded
        End If

        ' The text returned by mapIPars, whether an early notice or the list of added and
        ' associated parameters, is handed to errorLog under the title Parameter Report.
        errorLog(mapIPars(), "Parameter Report", True, False, 0, Nothing, Nothing)
        transStop(True, False, False)

        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Returns the report text; both early returns happen before transStart, so they leave no
    ''' transaction open and the document unchanged.
    ''' </summary>
    Public Function mapIPars() As String

        ' In a family document the FamilyInstance elements are the placed nested families; an
        ' empty result ends the method at once.
        Dim prIns As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilyInstance)).ToElements()
        If prIns.Count = 0 Then
            Return "There are no family instances in this family. Nothing to do."
        End If

        ' foundParIds dedupes by parameter Id, so when two nested instances expose a parameter
        ' with the same Id the second sighting is skipped and foundPars keeps one Parameter object
        ' per Id.
        Dim foundPars As New List(Of Autodesk.Revit.DB.Parameter)
        Dim foundParIds As New List(Of Autodesk.Revit.DB.ElementId)
        For Each i As FamilyInstance In prIns
            For Each par As Autodesk.Revit.DB.Parameter In i.Parameters
                Try
                    ' Reading GUID throws for parameters that are not shared, so the empty Catch
                    ' drops them; only shared parameters get past this line.
                    Dim parGUID = par.GUID
                    ' Keeps only parameters with an internal definition that is not built in,
                    ' since BuiltInParameter is INVALID for user-defined parameters.
                    Dim defn = TryCast(par.Definition, InternalDefinition)
                    If defn Is Nothing Then Continue For
                    Dim embp = defn.BuiltInParameter
                    If Not embp.Equals(BuiltInParameter.INVALID) Then Continue For
                    If Not foundParIds.Contains((par.Id)) Then
                        foundParIds.Add(par.Id)
                        foundPars.Add(par)
                    End If
                Catch ex As Exception
                End Try
            Next
        Next

        Dim retNames As IList(Of String) = New List(Of String)
        For Each fp As Parameter In foundPars
            ' A parameter counts only if ParameterChkAddSharedParamToFileForge accepts its name;
            ' the definition name then returned by ParameterGetSharedDefinition is stored once, so
            ' two nested parameters named Width give one entry.
            If ParameterChkAddSharedParamToFileForge(fp.Definition.Name, "", False, False, Nothing, False, False, False, "") Then
                Dim xPar As Definition = ParameterGetSharedDefinition(fp.Definition.Name, "")
                If Not retNames.Contains(xPar.Name) Then retNames.Add(xPar.Name)
            End If
        Next
        ' Nothing matched the shared parameter file, so the report gives the nested family count,
        ' the number of parameters found and the shared parameter file name.
        If retNames.Count = 0 Then
            Return "Of the " & prIns.Count & " nested families, there are " & wrap(foundPars.Count, False, False, ",") &
                myAddRet(" Shared parameters in use.", 2, False) & myAddRet("None of these have been defined in your current Shared Parameter File: ", 1, True) & getSharedParsFile(Nothing, False).Filename & vbCrLf
        End If

        Dim repText As String = ""
        Dim iRep As Integer = 0
        transStart("ZentaDex", False)
        For Each xPar As String In retNames
            ' Adds the parameter to the host family only when getProjParameterDefinition finds
            ' none by that name; its group and starting value come from the first nested instance
            ' carrying the name, and True makes it an instance parameter.
            If getProjParameterDefinition(xPar, False, False) Is Nothing Then
                If getAddSharedParametertoFamily(xPar, getParGroup(xPar), getParVal(xPar), True) IsNot Nothing Then
                    repText &= "Added shared Instance parameter " & wrap(xPar, False, False, ",") & vbCrLf
                    iRep += 1
                End If
            End If
        Next

        Dim iRepIn As Integer = 0
        ' Second pass over the same instances, run after the additions so each nested parameter
        ' can find its host target by name.
        For Each pr As FamilyInstance In prIns
            For Each par As Autodesk.Revit.DB.Parameter In pr.Parameters
                Try
                    ' Same shared-only filter as the first pass: a GUID read that throws skips the
                    ' parameter.
                    Dim parGUID = par.GUID
                Catch ex As Exception
                    Continue For
                End Try

                Try
                    ' getFamilyParameter matches names exactly, including case, so only a host
                    ' parameter spelled identically is used as the target.
                    Dim famPar As FamilyParameter = getFamilyParameter(par.Definition.Name)
                    If Not famPar Is Nothing Then
                        ' Any exception from the association is written to the report with its
                        ' stack trace instead of stopping the loop, so the remaining parameters
                        ' are still processed.
                        MYactiveDoc.doc.FamilyManager.AssociateElementParameterToFamilyParameter(par, famPar)
                        repText &= "Associated Instance parameter " & wrap(par.Definition.Name, False, False, ",") & " to family instance " & wrap(pr.Symbol.Family.Name & ":" & pr.Symbol.Name, False, False, ",") & vbCrLf
                        iRepIn += 1
                    End If
                Catch ex As Exception
                    If Command.debugAr Then MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                    repText &= "Failed assignment for: " & par.Definition.Name & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
                End Try
            Next
        Next
        ' Pairs with the transStart above; the added parameters and the associations all fall
        ' inside this one transaction.
        transStop(False, False, False)
        Return repText
    End Function

    ''' <summary>
    ''' Type-parameter counterpart of mapIPars over FamilySymbol elements; it does not filter out
    ''' built-in or non-shared parameters before the shared file check, and it dedupes by Parameter
    ''' equality rather than by Id.
    ''' </summary>
    Public Function mapTypePars() As String

        Dim prIns As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilySymbol)).ToElements()
        If prIns.Count = 0 Then
            Return "There are no family types in this family. Nothing to do."
        End If

        Dim foundPars As New List(Of Autodesk.Revit.DB.Parameter)
        For Each i As FamilySymbol In prIns
            For Each par As Autodesk.Revit.DB.Parameter In i.Parameters
                If Not foundPars.Contains(par) Then foundPars.Add(par)
            Next
        Next

        Dim retNames As IList(Of String) = New List(Of String)
        For Each fp As Parameter In foundPars
            If ParameterChkAddSharedParamToFileForge(fp.Definition.Name, "", False, False, Nothing, False, False, False, "") Then
                Dim xPar As Definition = ParameterGetSharedDefinition(fp.Definition.Name, "")
                If Not retNames.Contains(xPar.Name) Then retNames.Add(xPar.Name)
            End If
        Next
        If retNames.Count = 0 Then
            Return "Of the " & prIns.Count & " nested families types, none have any shared definition parameters."
        End If

        Dim iRep As Integer = 0
        Dim repText As String = ""
        transStart("ZentaDex", False)
        For Each xPar As String In retNames
            If getProjParameterDefinition(xPar, False, False) Is Nothing Then
                ' False adds the parameter as a type parameter, with group and value taken from
                ' the first family type carrying the name.
                If getAddSharedParametertoFamily(xPar, getTypeParGroup(xPar), getTypeParVal(xPar), False) IsNot Nothing Then
                    repText &= "Added shared Type parameter " & wrap(xPar, False, False, ",") & vbCrLf
                    iRep += 1
                End If
            End If
        Next

        Dim iRepTyp As Integer = 0
        For Each pr As FamilySymbol In prIns
            For Each par As Autodesk.Revit.DB.Parameter In pr.Parameters
                Try
                    Dim parGUID = par.GUID
                Catch ex As Exception
                    Continue For
                End Try
                Try
                    Dim famPar As FamilyParameter = getFamilyParameter(par.Definition.Name)
                    If Not famPar Is Nothing Then
                        ' Goes through MYactiveFam.famDoc, the same document that
                        ' getFamilyParameter searches for the target parameter.
                        MYactiveFam.famDoc.FamilyManager.AssociateElementParameterToFamilyParameter(par, famPar)
                        repText &= "Associated shared Type parameter " & wrap(par.Definition.Name, False, False, ",") & " to Family Type " & wrap(pr.Family.Name & ":" & pr.Name, False, False, ",") & vbCrLf
                        iRepTyp += 1
                    End If
                Catch ex As Exception
                    repText &= "Failed assignment for: " & par.Definition.Name & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
                End Try
            Next
        Next
        transStop(False, False, False)
        Return repText
    End Function

    ''' <summary>
    ''' Looks up parName case-insensitively across every group of the shared parameter file; on a
    ''' match it returns the host family parameter of that name if one exists, otherwise adds the
    ''' external definition with the given group and instance flag. Returns Nothing when no
    ''' definition matches or every matching add fails.
    ''' </summary>
    Public Shared Function getAddSharedParametertoFamily(ByVal parName As String, Optional ByVal BuiltInGroup As Autodesk.Revit.DB.BuiltInParameterGroup = BuiltInParameterGroup.INVALID, Optional ByVal parVal As Object = "", Optional ByVal asInstance As Boolean = True) As FamilyParameter
        Dim df As Document = MYactiveFam.famDoc
        Dim sPath As String = df.PathName

        For Each xDefGroup As DefinitionGroup In getSharedParsFile(Nothing, False).Groups
            For Each xDef As Autodesk.Revit.DB.Definition In xDefGroup.Definitions
                If parName.ToLower = xDef.Name.ToLower Then
                    ' Definitions read from a shared parameter file are ExternalDefinition
                    ' objects, which AddParameter needs to create a shared family parameter.
                    Dim xDefExt As ExternalDefinition = xDef
                    Dim xPar As FamilyParameter = df.FamilyManager.Parameter(xDefExt.Name)
                    If Not xPar Is Nothing Then
                        Return xPar
                    Else
                        Try
                            Dim famPar As FamilyParameter = df.FamilyManager.AddParameter(xDefExt, BuiltInGroup, asInstance)
                            ' FamilyManager.Set writes to the current type, so a family with no
                            ' types gets one named Type 1 before the value is set.
                            If df.FamilyManager.Types.Size = 0 Then df.FamilyManager.NewType("Type 1")
                            If Not parVal Is Nothing Then
                                ' Dispatches on the runtime type of parVal as returned by
                                ' getParVal or getTypeParVal: a boxed Double 0.5 is set as a
                                ' double, an ElementId as an id, while Nothing or any other type
                                ' leaves the new parameter without a starting value.
                                Select Case parVal.GetType
                                    Case GetType(Double)
                                        df.FamilyManager.Set(famPar, CType(parVal, Double))
                                    Case GetType(Integer)
                                        df.FamilyManager.Set(famPar, CType(parVal, Integer))
                                    Case GetType(ElementId)
                                        df.FamilyManager.Set(famPar, CType(parVal, ElementId))
                                    Case GetType(String)
                                        df.FamilyManager.Set(famPar, parVal.ToString)
                                End Select
                            End If
                            Return famPar
                        Catch ex As Exception
                            ' A failed add or set is shown and the loops go on, so a later
                            ' definition with a matching name can still be tried.
                            MsgBox(ex.Message & ex.StackTrace)
                        End Try
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-sensitive exact match on the definition name; returns the first hit or Nothing.
    ''' </summary>
    Public Shared Function getFamilyParameter(ByVal pName As String) As Autodesk.Revit.DB.FamilyParameter
        Dim fm As FamilyManager = MYactiveFam.famDoc.FamilyManager
        Dim pars As FamilyParameterSet = fm.Parameters
        Dim xPar As FamilyParameter
        For Each xPar In pars
            If pName = xPar.Definition.Name Then
                Return xPar
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Group of the first parameter with this exact name on any nested instance, so collection
    ''' order decides which instance wins; with no match it returns the enum member whose value is
    ''' 0.
    ''' </summary>
    Public Shared Function getParGroup(ByVal pName As String) As Autodesk.Revit.DB.BuiltInParameterGroup
        Dim xArr As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilyInstance)).ToElements()
        Dim aList As List(Of Parameter) = New List(Of Parameter)
        For Each aFamInst As FamilyInstance In xArr
            For Each par As Parameter In aFamInst.Parameters
                If par.Definition.Name = pName Then
                    Return par.Definition.ParameterGroup
                End If
            Next
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Same lookup as getParGroup, over family types instead of nested instances.
    ''' </summary>
    Public Shared Function getTypeParGroup(ByVal pName As String) As Autodesk.Revit.DB.BuiltInParameterGroup
        Dim xArr As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilySymbol)).ToElements()
        Dim aList As List(Of Parameter) = New List(Of Parameter)
        For Each aFamInst As FamilySymbol In xArr
            For Each par As Parameter In aFamInst.Parameters
                If par.Definition.Name = pName Then
                    Return par.Definition.ParameterGroup
                End If
            Next
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns the first family type value for pName, boxed by storage type so
    ''' getAddSharedParametertoFamily can dispatch on it; Nothing when no type carries the name.
    ''' </summary>
    Public Shared Function getTypeParVal(ByVal pName As String) As Object
        Dim xArr As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilySymbol)).ToElements()
        Dim aList As List(Of Parameter) = New List(Of Parameter)
        For Each aFamInst As FamilySymbol In xArr
            For Each par As Parameter In aFamInst.Parameters
                If par.Definition.Name = pName Then
                    Select Case par.StorageType
                        Case StorageType.Double
                            Return par.AsDouble
                        Case StorageType.ElementId
                            ' An id of zero or below is returned as Nothing, so for example an id
                            ' of -1 leads to no value being set on the new parameter.
                            If par.AsElementId.IntegerValue > 0 Then Return par.AsElementId Else Return Nothing
                        Case StorageType.Integer
                            Return par.AsInteger
                        Case StorageType.None
                            Return ""
                        Case StorageType.String
                            Return par.AsString
                        Case Else
                            Return ""
                    End Select
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Instance-side twin of getTypeParVal: the same storage-type mapping applied to the first
    ''' nested instance parameter with the exact name.
    ''' </summary>
    Public Shared Function getParVal(ByVal pName As String) As Object
        Dim xArr As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.FamilyInstance)).ToElements()
        Dim aList As List(Of Parameter) = New List(Of Parameter)
        For Each aFamInst As FamilyInstance In xArr
            For Each par As Parameter In aFamInst.Parameters
                If par.Definition.Name = pName Then
                    Select Case par.StorageType
                        Case StorageType.Double
                            Return par.AsDouble
                        Case StorageType.ElementId
                            If par.AsElementId.IntegerValue > 0 Then Return par.AsElementId Else Return Nothing
                        Case StorageType.Integer
                            Return par.AsInteger
                        Case StorageType.None
                            Return ""
                        Case StorageType.String
                            ' AsString can give Nothing for unset text, which makes
                            ' getAddSharedParametertoFamily skip setting a value.
                            Return par.AsString
                        Case Else
                            Return ""
                    End Select
                End If
            Next
        Next
        Return Nothing
    End Function

End Class
