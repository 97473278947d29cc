' Plain stand-in for the host API's Document, written from the plug-in's calls: an in-memory store of
' elements, opened from and saved to the plain text model file (ModelFile.vb).
' Element ids are given out by NewId (positive, rising). Delete also removes the elements that depend on
' the deleted ones (hosted by, owned by, on the level of, of the type of, or members of a deleted element).
' Transactions snapshot the document (each element's model-file line) and RollBack restores it in place.
Namespace Autodesk.Revit.DB

    Partial Public Class Document
        Friend ReadOnly Store As New SortedDictionary(Of Integer, Element)
        Friend NextIdValue As Integer = 1
        Friend ActiveViewId As ElementId = ElementId.InvalidElementId
        Friend SelectedIds As New List(Of ElementId)
        ' What the user has picked of the selection since a command began (or the selection was set): each selected
        ' element is picked once, then a pick is cancelled, as Esc does.
        Friend PickedIds As New HashSet(Of ElementId)
        ' How many of the points the model file lists ("picks") have been clicked since a command began.
        Friend PickedPoints As Integer
        Friend Bag As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend OpenTransactions As Integer
        Friend TitleValue As String = ""
        Friend PathNameValue As String = ""
        Friend IsFamily As Boolean
        Friend Modified As Boolean
        Friend Closed As Boolean
        Friend Linked As Boolean
        Private ReadOnly definitions As New Dictionary(Of String, InternalDefinition)(StringComparer.Ordinal)
        Private ReadOnly app As ApplicationServices.Application
        Private settingsValue As Settings

        Friend Sub New(app As ApplicationServices.Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Application As ApplicationServices.Application
            Get
                Return app
            End Get
        End Property

        Public ReadOnly Property Settings As Settings
            Get
                If settingsValue Is Nothing Then settingsValue = New Settings(Me)
                Return settingsValue
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return TitleValue
            End Get
        End Property

        Public ReadOnly Property PathName As String
            Get
                Return PathNameValue
            End Get
        End Property

        Public ReadOnly Property IsFamilyDocument As Boolean
            Get
                Return IsFamily
            End Get
        End Property

        Public ReadOnly Property IsModifiable As Boolean
            Get
                Return OpenTransactions > 0
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        ' Opened as a link (RevitLinkInstance.GetLinkDocument).
        Public ReadOnly Property IsLinked As Boolean
            Get
                Return Linked
            End Get
        End Property

        Public ReadOnly Property IsWorkshared As Boolean
            Get
                Return TypeOf GetProp("workshared") Is Boolean AndAlso CBool(GetProp("workshared"))
            End Get
        End Property

        Public ReadOnly Property IsValidObject As Boolean
            Get
                Return Not Closed
            End Get
        End Property

        ' A document shows its active view only while it is the active document.
        Public ReadOnly Property ActiveView As View
            Get
                If Application?.ActiveDocument IsNot Nothing AndAlso Application.ActiveDocument IsNot Me Then Return Nothing
                Return TryCast(GetElement(ActiveViewId), View)
            End Get
        End Property

        Public ReadOnly Property Create As Creation.DocumentCreation
            Get
                Return New Creation.DocumentCreation(Me)
            End Get
        End Property

        ' ---- elements ----

        Friend Function NewId() As Integer
            NextIdValue += 1
            Return NextIdValue - 1
        End Function

        ' Adds an element (giving it the next id unless it has one, and the parameters bound to its category) and returns it.
        Friend Function AddElement(Of T As Element)(e As T) As T
            If e.IdValue.IntegerValue <= 0 Then e.IdValue = New ElementId(NewId())
            NextIdValue = Math.Max(NextIdValue, e.IdValue.IntegerValue + 1)
            e.Doc = Me
            Store(e.IdValue.IntegerValue) = e
            ApplyBindings(e)
            Return e
        End Function

        Friend ReadOnly Property Elements As IEnumerable(Of Element)
            Get
                Return Store.Values
            End Get
        End Property

        Friend Function Contains(e As Element) As Boolean
            Dim found As Element = Nothing
            Return Store.TryGetValue(e.IdValue.IntegerValue, found) AndAlso found Is e
        End Function

        Public Function GetElement(id As ElementId) As Element
            Dim e As Element = Nothing
            If id IsNot Nothing Then Store.TryGetValue(id.IntegerValue, e)
            Return e
        End Function

        Public Function GetElement(uniqueId As String) As Element
            Return Store.Values.FirstOrDefault(Function(e) e.UniqueId = uniqueId)
        End Function

        Public Function GetElement(reference As Reference) As Element
            Return If(reference Is Nothing, Nothing, GetElement(reference.ElementId))
        End Function

        Public Function Delete(id As ElementId) As ICollection(Of ElementId)
            Return Delete(New List(Of ElementId) From {id})
        End Function

        Public Function Delete(ids As ICollection(Of ElementId)) As ICollection(Of ElementId)
            Dim gone As New List(Of ElementId)
            Dim queue As New Queue(Of ElementId)(ids)
            While queue.Count > 0
                Dim id = queue.Dequeue()
                If id Is Nothing Then Continue While
                ' A parameter's id: its binding and values go, and its shared parameter element with them.
                Dim def = definitions.Values.FirstOrDefault(Function(d) d.HasId(id))
                If def IsNot Nothing AndAlso Not Store.ContainsKey(id.IntegerValue) Then
                    If Not ParameterBindings.Remove(def) Then Continue While
                    gone.Add(id)
                    For Each s In Store.Values.OfType(Of SharedParameterElement)().Where(Function(x) def.SharedGuid <> Guid.Empty AndAlso x.GuidValue = def.SharedGuid)
                        queue.Enqueue(s.IdValue)
                    Next
                    Continue While
                End If
                ' A subcategory's id: it goes, with its graphics styles.
                Dim subcat = Settings.Categories.ById(id)
                If subcat IsNot Nothing AndAlso subcat.Parent IsNot Nothing AndAlso Not subcat.IsBuiltIn Then
                    Settings.Categories.Remove(subcat)
                    gone.Add(id)
                    For Each g In Store.Values.OfType(Of GraphicsStyle)().Where(Function(x) x.GetProp(Of ElementId)("cat", Nothing) = id)
                        queue.Enqueue(g.IdValue)
                    Next
                    Continue While
                End If
                Dim spe = TryCast(GetElement(id), SharedParameterElement)
                If Not Store.Remove(id.IntegerValue) Then Continue While
                If spe IsNot Nothing Then ParameterBindings.Remove(spe.GetDefinition())
                gone.Add(id)
                SelectedIds.Remove(id)
                For Each e In Store.Values
                    If id = e.HostId OrElse id = e.OwnerViewIdValue OrElse id = e.LevelIdValue OrElse id = e.TypeId OrElse id = e.GroupId Then queue.Enqueue(e.IdValue)
                    ' A deleted primary view takes its dependent views with it.
                    If id.Equals(e.GetProp("primary")) Then queue.Enqueue(e.IdValue)
                    ' A deleted filter leaves every view that applies it.
                    If TypeOf e Is View AndAlso DirectCast(e, View).GetFilters().Contains(id) Then DirectCast(e, View).RemoveFilter(id)
                Next
            End While
            Return gone
        End Function

        Public Sub Regenerate()
        End Sub

        ' ---- parameter definitions, one per built-in parameter or name ----

        Friend Function GetDefinition(bip As BuiltInParameter, Optional displayName As String = Nothing) As InternalDefinition
            Dim d As InternalDefinition = Nothing
            If Not definitions.TryGetValue("." & bip.ToString(), d) Then
                d = New InternalDefinition(Me, If(displayName, BuiltInNames.DisplayName(bip)), bip, Guid.Empty)
                definitions("." & bip.ToString()) = d
            ElseIf displayName IsNot Nothing Then
                d.Name = displayName
            End If
            Return d
        End Function

        Friend Function GetDefinition(name As String, Optional sharedGuid As Guid = Nothing) As InternalDefinition
            Dim d As InternalDefinition = Nothing
            If Not definitions.TryGetValue(":" & name, d) Then
                d = New InternalDefinition(Me, name, BuiltInParameter.INVALID, sharedGuid)
                definitions(":" & name) = d
            ElseIf sharedGuid <> Guid.Empty Then
                d.SharedGuid = sharedGuid
            End If
            Return d
        End Function

        ' ---- document-level property bag (saved on the model file's Document line) ----

        Friend Function GetProp(key As String) As Object
            Dim v As Object = Nothing
            Bag.TryGetValue(key, v)
            Return v
        End Function

        Friend Function IdList(key As String) As List(Of ElementId)
            Return New List(Of ElementId)(If(TryCast(GetProp(key), IEnumerable(Of ElementId)), New List(Of ElementId)))
        End Function

        Friend Sub SetProp(key As String, value As Object)
            If value Is Nothing Then Bag.Remove(key) Else Bag(key) = value
        End Sub

        ' ---- saving and closing ----

        Public Sub Save()
            If PathNameValue = "" Then Throw New InvalidOperationException("The document has no file yet; use SaveAs.")
            SetProp("format", Nothing)   ' the host saves a file in its own release, which a file names by no format
            ModelFile.Write(Me, PathNameValue)
            Modified = False
        End Sub

        Public Sub Save(options As SaveOptions)
            Save()
        End Sub

        Public Sub SaveAs(path As String)
            SaveAs(path, New SaveAsOptions())
        End Sub

        Public Sub SaveAs(path As String, options As SaveAsOptions)
            If IO.File.Exists(path) AndAlso Not options.OverwriteExistingFile Then Throw New IO.IOException("The file exists: " & path)
            PathNameValue = IO.Path.GetFullPath(path)
            TitleValue = IO.Path.GetFileNameWithoutExtension(path)
            ApplySaveAsOptions(options)
            Save()
        End Sub

        Public Function Close() As Boolean
            Return Close(True)
        End Function

        ' Closes the document, saving it first when asked and it has a file and changes.
        Public Function Close(saveModified As Boolean) As Boolean
            app.Raise("DocumentClosing", app, New Events.DocumentClosingEventArgs())
            If saveModified AndAlso Modified AndAlso PathNameValue <> "" Then Save()
            Closed = True
            app.DocumentList.Remove(Me)
            Return True
        End Function
    End Class

    Public Class DocumentSet : Inherits ItemSet(Of Document)
        Public Function ForwardIterator() As DocumentSetIterator
            Return New DocumentSetIterator(Items)
        End Function
    End Class

    Public Class DocumentSetIterator : Inherits ItemSetIterator(Of Document)
        Friend Sub New(items As IEnumerable(Of Document))
            MyBase.New(items)
        End Sub
    End Class

    Public Class SaveOptions
    End Class

    Partial Public Class SaveAsOptions
        Public Property OverwriteExistingFile As Boolean
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    ' The document's factory of new elements (Document.Create); others add its Create/New methods.
    ' (The plug-in never names this class; its name avoids a clash with DB.Document where both are imported.)
    Partial Public Class DocumentCreation
        Friend ReadOnly Doc As DB.Document
        Friend Sub New(doc As DB.Document)
            Me.Doc = doc
        End Sub
    End Class
End Namespace
