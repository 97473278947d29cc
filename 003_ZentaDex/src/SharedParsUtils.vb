' Extension functions that translate between Revit spec labels (the names users see) and spec type
' catalog strings. The forward lookup searches the ids from SpecUtils.GetAllSpecs plus extra ids
' that myGetAllSpecs builds by reflection, while the reverse lookup searches only
' SpecUtils.GetAllSpecs.
Imports System.Reflection
Imports Autodesk.Revit.DB

Public Class sharedParsUtils


End Class

Module extensions
    ''' <summary>
    ''' Gets only the builtin name of a parameter - given the user visible name.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myGetBuiltinNameByUserVisibleName(ByVal name As String, Optional ByRef retFID As ForgeTypeId = Nothing) As String
        ' "Yes/No" is answered directly with the Boolean YesNo spec, without searching.
        If name = "Yes/No" Then
            retFID = SpecTypeId.Boolean.YesNo
            Return "YesNo"
        End If

        Dim LabelNames As List(Of ForgeTypeId) = myGetAllSpecs()

        ' The first spec whose label equals name exactly (case-sensitive) wins; if its label can't
        ' be read, its raw TypeId is compared instead.
        For Each labelName As ForgeTypeId In LabelNames
            Dim label As String = ""
            Try
                label = LabelUtils.GetLabelForSpec(labelName)
            Catch ex As Exception
                label = labelName.TypeId
            End Try
            If label.Equals(name) Then
                retFID = labelName
                Try
                    ' Returns the catalog string and falls back to the label when the spec has
                    ' none; retFID is set either way.
                    Return UnitUtils.GetTypeCatalogStringForSpec(labelName)
                Catch ex As Exception
                    Return LabelUtils.GetLabelForSpec(labelName)
                End Try
            End If
        Next
        ' No match gives an empty string and leaves retFID unchanged.
        Return ""
    End Function

    Public Function myGetAllSpecs() As List(Of ForgeTypeId)
        Dim t As Type = GetType(SpecTypeId)
        Dim tm As MemberInfo() = t.GetMembers
        Dim nt = t.GetNestedTypes
        Dim mylist As New List(Of Autodesk.Revit.DB.ForgeTypeId)

        For Each st As Type In nt
            Dim mi As MemberInfo() = st.GetMembers
            For Each memb As MemberInfo In mi
                Dim bite As Reflection.MemberTypes = memb.MemberType
                If bite.Equals(Reflection.MemberTypes.Property) Then
                    ' These ids hold only the property's name, not the id the property returns.
                    ' They are appended after the real specs, so a match on the real specs is
                    ' always found first.
                    Dim ss As New Autodesk.Revit.DB.ForgeTypeId(memb.Name)
                    mylist.Add(ss)
                End If
            Next
        Next

        Dim LabelNames As List(Of ForgeTypeId) = SpecUtils.GetAllSpecs()
        For Each fo As ForgeTypeId In mylist
            LabelNames.Add(fo)
        Next
        Return LabelNames

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myGetVisibleNameByBuiltInName(ByVal name As String) As String
        Dim LabelNames As List(Of ForgeTypeId) = SpecUtils.GetAllSpecs()
        Dim checklist As New List(Of String)
        Dim checklist1 As New List(Of String)

        For Each labelName As ForgeTypeId In LabelNames
            Dim s As String = ""
            Try
                s = UnitUtils.GetTypeCatalogStringForSpec(labelName)
            Catch ex As Exception
                s = ""
            End Try
            ' When no catalog string matches, the function ends without a Return and so yields Nothing.
            If s.Equals(name) Then
                Return LabelUtils.GetLabelForSpec(labelName)
            End If
        Next
    End Function

End Module
