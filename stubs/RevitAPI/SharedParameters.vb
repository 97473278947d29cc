' Plain stand-in for the host API's shared parameter file and definitions (Application.OpenSharedParameterFile,
' DefinitionFile, DefinitionGroups, DefinitionGroup, Definitions, ExternalDefinition, ExternalDefinitionCreationOptions,
' and the data of Definition/InternalDefinition), written from the plug-in's calls.
' The file is the plain tab-separated text that the plug-in itself writes (Utils.createSharedParameterDefinitionHeader):
'   # comment lines
'   *META  VERSION  MINVERSION          META   2  1
'   *GROUP ID  NAME                     GROUP  1  <name>
'   *PARAM GUID NAME DATATYPE DATACATEGORY GROUP VISIBLE DESCRIPTION USERMODIFIABLE [HIDEWHENNOVALUE]
'   PARAM  <guid> <name> <DATATYPE> <category> <group id> 1 <text> 1 [0]
' DATATYPE is a spec's catalog string (UnitUtils.GetTypeCatalogStringForSpec: TEXT, LENGTH, YESNO ...); a spec's type id
' or label is read too; FAMILYTYPE takes its category from DATACATEGORY. A file with an unknown data type does not open.
' OpenSharedParameterFile reads the file named by SharedParametersFilename each time; creating a group or a definition
' writes the whole file back.
' An internal definition's data (spec, group, visibility, varying across groups) is kept in the document's bag under
' "spec|", "group|", "hidden|", "varies|" and its key, so that the model file saves it.
Namespace Autodesk.Revit.DB

    Partial Public MustInherit Class Definition
        Public Overridable Function GetDataType() As ForgeTypeId
            Return New ForgeTypeId()
        End Function

        Public Overridable ReadOnly Property ParameterGroup As BuiltInParameterGroup
            Get
                Return BuiltInParameterGroup.INVALID
            End Get
        End Property
    End Class

    Partial Public Class InternalDefinition
        Friend ReadOnly Property Key As String
            Get
                Return If(BuiltInParameter <> BuiltInParameter.INVALID, "." & BuiltInParameter.ToString(), ":" & Name)
            End Get
        End Property

        Friend Function GetData(Of T)(what As String, fallback As T) As T
            Dim v = Doc.GetProp(what & "|" & Key)
            Return If(TypeOf v Is T, DirectCast(v, T), fallback)
        End Function

        Friend Sub SetData(what As String, value As Object)
            Doc.SetProp(what & "|" & Key, value)
        End Sub

        ' The spec kept for the definition, else its family parameter's, else the one its parameters' storage implies
        ' (a number is a length).
        Public Overrides Function GetDataType() As ForgeTypeId
            Dim spec = GetData(Of String)("spec", Nothing)
            If spec IsNot Nothing Then Return New ForgeTypeId(spec)
            ' In a family document, the spec of the family parameter of that name.
            Dim fp = If(Doc.IsFamily AndAlso BuiltInParameter = BuiltInParameter.INVALID, Doc.FamilyManager.Parameter(Name), Nothing)
            If fp IsNot Nothing AndAlso TypeOf fp.Data("spec") Is String Then Return New ForgeTypeId(CStr(fp.Data("spec")))
            For Each e In Doc.Elements
                Dim p = e.Params.FirstOrDefault(Function(x) x.Definition Is Me)
                If p Is Nothing Then Continue For
                Select Case p.StorageType
                    Case StorageType.String : Return SpecTypeId.String.Text
                    Case StorageType.Integer : Return SpecTypeId.Int.Integer
                    Case StorageType.Double : Return SpecTypeId.Length
                End Select
                Exit For
            Next
            Return New ForgeTypeId()
        End Function

        Public Overrides ReadOnly Property ParameterGroup As BuiltInParameterGroup
            Get
                Return CType(GetData(Of Integer)("group", BuiltInParameterGroup.INVALID), BuiltInParameterGroup)
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return Not GetData(Of Boolean)("hidden", False)
            End Get
        End Property

        Public ReadOnly Property VariesAcrossGroups As Boolean
            Get
                Return GetData(Of Boolean)("varies", False)
            End Get
        End Property

        Public Function SetAllowVaryBetweenGroups(document As Document, allowVaryBetweenGroups As Boolean) As ICollection(Of ElementId)
            SetData("varies", If(allowVaryBetweenGroups, CObj(True), Nothing))
            Return New List(Of ElementId)
        End Function
    End Class

    Partial Public Class ExternalDefinition
        Public Property GUID As Guid
        Public Property Description As String = ""
        Public Property Visible As Boolean = True
        Public Property UserModifiable As Boolean = True
        Friend HideWhenNoValue As Boolean
        Friend Spec As ForgeTypeId = New ForgeTypeId()
        Friend DataCategory As String = ""
        Friend GroupValue As DefinitionGroup

        Public ReadOnly Property OwnerGroup As DefinitionGroup
            Get
                Return GroupValue
            End Get
        End Property

        Public Overrides Function GetDataType() As ForgeTypeId
            Return Spec
        End Function
    End Class

    Partial Public Class ExternalDefinitionCreationOptions
        Friend ReadOnly Name As String
        Friend ReadOnly Spec As ForgeTypeId
        Public Property Visible As Boolean = True
        Public Property Description As String = ""

        Public Sub New(name As String, dataType As ForgeTypeId)
            Me.Name = name
            Spec = dataType
        End Sub
    End Class

    ' Definitions by name; enumerated in file order.
    Partial Public Class DefinitionSet
        Implements IEnumerable(Of Definition)
        Friend ReadOnly Items As New List(Of Definition)

        Public ReadOnly Property Size As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Definition
            Get
                Return Items.FirstOrDefault(Function(d) d.Name = name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Definition) Implements IEnumerable(Of Definition).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ' A group's definitions; Create adds one (a new shared parameter) and writes the file. A Definitions made with New
    ' belongs to no file: its definitions are shared parameters that only the caller holds.
    Partial Public Class Definitions
        Friend Group As DefinitionGroup

        Public Sub New()
        End Sub

        Public Function Create(options As ExternalDefinitionCreationOptions) As Definition
            If Items.Any(Function(x) String.Equals(x.Name, options.Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("A parameter of this name is already in the group: " & options.Name)
            End If
            If Not TypeIdKind(options.Spec).StartsWith("autodesk.spec") AndAlso Not Category.IsBuiltInCategory(options.Spec) Then
                Throw New ArgumentException("Not a parameter data type: " & If(options.Spec Is Nothing, "", options.Spec.TypeId))
            End If
            Dim d As New ExternalDefinition(options.Name) With {
                .GUID = Guid.NewGuid(), .Spec = options.Spec, .Visible = options.Visible,
                .Description = If(options.Description, ""), .GroupValue = Group}
            Items.Add(d)
            If Group IsNot Nothing Then Group.File.Write()
            Return d
        End Function
    End Class

    Partial Public Class DefinitionGroup
        Friend ReadOnly File As DefinitionFile
        Friend ReadOnly Number As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property Definitions As New Definitions()

        Friend Sub New(file As DefinitionFile, number As Integer, name As String)
            Me.File = file
            Me.Number = number
            Me.Name = name
            Definitions.Group = Me
        End Sub
    End Class

    Partial Public Class DefinitionGroups
        Implements IEnumerable(Of DefinitionGroup)
        Friend ReadOnly File As DefinitionFile
        Friend ReadOnly Items As New List(Of DefinitionGroup)

        Friend Sub New(file As DefinitionFile)
            Me.File = file
        End Sub

        Public ReadOnly Property Size As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As DefinitionGroup
            Get
                Return Items.FirstOrDefault(Function(g) g.Name = name)
            End Get
        End Property

        Public Function Create(name As String) As DefinitionGroup
            If Items.Any(Function(x) x.Name = name) Then Throw New ArgumentException("The group exists: " & name)
            Dim g As New DefinitionGroup(File, If(Items.Count = 0, 1, Items.Max(Function(x) x.Number) + 1), name)
            Items.Add(g)
            File.Write()
            Return g
        End Function

        Public Function GetEnumerator() As IEnumerator(Of DefinitionGroup) Implements IEnumerable(Of DefinitionGroup).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Partial Public Class DefinitionFile
        Public ReadOnly Property Filename As String
        Public ReadOnly Property Groups As DefinitionGroups
        Private hideColumn As Boolean = True
        Private meta As String = "2" & vbTab & "1"

        Private Sub New(path As String)
            Filename = path
            Groups = New DefinitionGroups(Me)
        End Sub

        Friend Shared Function Read(path As String) As DefinitionFile
            Dim f As New DefinitionFile(path)
            Dim byNumber As New Dictionary(Of Integer, DefinitionGroup)
            Dim cols As String() = {"GUID", "NAME", "DATATYPE", "DATACATEGORY", "GROUP", "VISIBLE", "DESCRIPTION", "USERMODIFIABLE", "HIDEWHENNOVALUE"}
            f.hideColumn = False
            Dim n = 0
            For Each line In IO.File.ReadAllLines(path)
                n += 1
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Dim parts = line.Split(ControlChars.Tab)
                Select Case parts(0)
                    Case "*PARAM"
                        cols = parts.Skip(1).ToArray()
                        f.hideColumn = cols.Contains("HIDEWHENNOVALUE")
                    Case "META"
                        f.meta = String.Join(vbTab, parts.Skip(1))
                    Case "GROUP"
                        Dim g As New DefinitionGroup(f, Integer.Parse(parts(1), CultureInfo.InvariantCulture), parts(2))
                        byNumber(g.Number) = g
                        f.Groups.Items.Add(g)
                    Case "PARAM"
                        Dim col = Function(name As String) As String
                                      Dim i = Array.IndexOf(cols, name) + 1
                                      Return If(i > 0 AndAlso i < parts.Length, parts(i), "")
                                  End Function
                        Dim grp As DefinitionGroup = Nothing
                        If Not byNumber.TryGetValue(Integer.Parse(col("GROUP"), CultureInfo.InvariantCulture), grp) Then
                            Throw New FormatException(path & " line " & n & ": no group " & col("GROUP"))
                        End If
                        Dim spec = SpecOfCatalog(col("DATATYPE"), col("DATACATEGORY"))
                        If spec Is Nothing Then Throw New FormatException(path & " line " & n & ": unknown data type " & col("DATATYPE"))
                        grp.Definitions.Items.Add(New ExternalDefinition(col("NAME")) With {
                            .GUID = Guid.Parse(col("GUID")), .Spec = spec, .DataCategory = col("DATACATEGORY"),
                            .Visible = col("VISIBLE") <> "0", .Description = col("DESCRIPTION"),
                            .UserModifiable = col("USERMODIFIABLE") <> "0", .HideWhenNoValue = col("HIDEWHENNOVALUE") = "1",
                            .GroupValue = grp})
                End Select
            Next
            Return f
        End Function

        ' DATATYPE as a catalog string, a spec type id or a spec label; FAMILYTYPE with a built-in category.
        Private Shared Function SpecOfCatalog(dataType As String, dataCategory As String) As ForgeTypeId
            If dataType.Equals("FAMILYTYPE", StringComparison.OrdinalIgnoreCase) Then
                Dim bic As BuiltInCategory
                If [Enum].TryParse(dataCategory, bic) Then Return CategoryTypeId(bic)
                Return Nothing
            End If
            For Each s In AllSpecs()
                If dataType.Equals(UnitUtils.GetTypeCatalogStringForSpec(s), StringComparison.OrdinalIgnoreCase) OrElse
                   dataType = s.TypeId OrElse dataType.Equals(LabelUtils.GetLabelForSpec(s), StringComparison.OrdinalIgnoreCase) Then Return s
            Next
            Return Nothing
        End Function

        Friend Sub Write()
            Dim l As New List(Of String) From {"# This is a Revit shared parameter file.", "# Do not edit manually.",
                "*META" & vbTab & "VERSION" & vbTab & "MINVERSION", "META" & vbTab & meta,
                "*GROUP" & vbTab & "ID" & vbTab & "NAME"}
            For Each g In Groups
                l.Add("GROUP" & vbTab & g.Number & vbTab & g.Name)
            Next
            l.Add("*PARAM" & vbTab & "GUID" & vbTab & "NAME" & vbTab & "DATATYPE" & vbTab & "DATACATEGORY" & vbTab & "GROUP" & vbTab &
                  "VISIBLE" & vbTab & "DESCRIPTION" & vbTab & "USERMODIFIABLE" & If(hideColumn, vbTab & "HIDEWHENNOVALUE", ""))
            For Each g In Groups
                For Each d As ExternalDefinition In g.Definitions
                    Dim bic = Category.GetBuiltInCategory(d.Spec)
                    l.Add(String.Join(vbTab, "PARAM", d.GUID.ToString(), d.Name,
                          If(bic <> BuiltInCategory.INVALID, "FAMILYTYPE", UnitUtils.GetTypeCatalogStringForSpec(d.Spec)),
                          If(bic <> BuiltInCategory.INVALID, bic.ToString(), d.DataCategory), g.Number, If(d.Visible, "1", "0"),
                          d.Description.Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " "), If(d.UserModifiable, "1", "0")) &
                          If(hideColumn, vbTab & If(d.HideWhenNoValue, "1", "0"), ""))
                Next
            Next
            IO.File.WriteAllLines(Filename, l)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        ' The shared parameter file named by SharedParametersFilename, read afresh; Nothing when none is named or it is missing.
        Public Function OpenSharedParameterFile() As DB.DefinitionFile
            If String.IsNullOrEmpty(SharedParametersFilename) OrElse Not IO.File.Exists(SharedParametersFilename) Then Return Nothing
            Return DB.DefinitionFile.Read(SharedParametersFilename)
        End Function
    End Class
End Namespace
