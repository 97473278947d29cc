' Stand-in for the Word interop assembly (namespace Microsoft.Office.Interop.Word): a plain stand-in
' written from the calls in 003_ZentaDex/src/roomData*.vb and ExtensionsModule*.vb, holding only the
' members they call, in the forms they call them. There is no Word program here. A document is a real
' .docx (or .dotx) package, read, changed and written through DocumentFormat.OpenXml: fields are read
' from and filled into the file's field codes, tables gain and lose rows, columns and cells, sections
' are broken, copied and deleted, and headers and footers are unlinked by copying their parts.
' Text of cells reads as Word gives it, each paragraph ending in a carriage return and each cell in
' Chr(13) & Chr(7), which the callers cut off. The clipboard is the application's own, not the system's.
' What only shows things (Visible, the view type) is only stored. There is no field engine, so
' Fields.Update leaves the stored results; the predefined table looks of AutoFormat are Word's own,
' not the file's, so it does nothing; an OLE object needs its program, so AddOLEObject links only
' what reads as a picture and inserts nothing for other files.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports A = DocumentFormat.OpenXml.Drawing

Namespace Global.Microsoft.Office.Interop.Word

    Public Enum WdViewType
        wdNormalView
        wdPrintView
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary
        wdHeaderFooterFirstPage
    End Enum

    ''' <summary>wdFieldEmpty stands for every kind of field that is not a merge field.</summary>
    Public Enum WdFieldType
        wdFieldEmpty
        wdFieldMergeField
    End Enum

    Public Enum WdUnits
        wdStory
    End Enum

    Public Enum WdBreakType
        wdSectionBreakNextPage
    End Enum

    Public Enum WdRecoveryType
        wdFormatOriginalFormatting
    End Enum

    Public Enum WdTableFormat
        wdTableFormatColorful2
    End Enum

    ''' <summary>What CreateObject("Word.Application") makes: a list of open documents, a selection
    ''' and a clipboard.</summary>
    <ComVisible(True), ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        ''' <summary>Empty: documents are saved as Word documents (.docx).</summary>
        Public ReadOnly Property DefaultSaveFormat As String = ""
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property Selection As Selection
        Friend Clipboard As New List(Of OpenXmlElement)
        Friend Active As Document

        Public Sub New()
            Documents = New Documents(Me)
            Selection = New Selection(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Active Is Nothing Then Throw New COMException("This command is not available because no document is open.")
                Return Active
            End Get
        End Property

        ''' <summary>Closes every open document without saving it.</summary>
        Public Sub Quit()
            Do While Documents.Count > 0
                Documents.Last.Close()
            Loop
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly list As New List(Of Document)
        Private ReadOnly app As Application
        Private made As Integer

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Friend ReadOnly Property Last As Document
            Get
                Return list(list.Count - 1)
            End Get
        End Property

        ''' <summary>A new, unsaved document holding a copy of the Template file's content; it becomes
        ''' the active document.</summary>
        Public Function Add(Template As Object) As Document
            If Not File.Exists(CStr(Template)) Then Throw New COMException("'" & CStr(Template) & "' could not be found.")
            made += 1
            Dim d As New Document(app, CStr(Template), "Document" & made)
            list.Add(d)
            app.Active = d
            Return d
        End Function

        Friend Sub Remove(d As Document)
            list.Remove(d)
            If app.Active Is d Then app.Active = If(list.Count = 0, Nothing, Last)
        End Sub
    End Class

    Public Class Document
        Friend ReadOnly App As Application
        Friend ReadOnly Package As WordprocessingDocument
        Private name As String
        Private saved As Boolean
        Public ReadOnly Property ActiveWindow As New Window()

        Friend Sub New(app As Application, file As String, name As String)
            Me.App = app
            Me.name = name
            Dim data As New MemoryStream()
            Dim bytes() As Byte = IO.File.ReadAllBytes(file)
            data.Write(bytes, 0, bytes.Length)
            Package = WordprocessingDocument.Open(data, True)
            If Package.DocumentType = WordprocessingDocumentType.Template Then Package.ChangeDocumentType(WordprocessingDocumentType.Document)
            If Package.DocumentType = WordprocessingDocumentType.MacroEnabledTemplate Then Package.ChangeDocumentType(WordprocessingDocumentType.MacroEnabledDocument)
            If Body.GetFirstChild(Of W.SectionProperties)() Is Nothing Then Body.Append(New W.SectionProperties())
        End Sub

        ''' <summary>The file it was last saved to, else its name, such as Document1.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return name
            End Get
        End Property

        Friend ReadOnly Property Body As W.Body
            Get
                Return Package.MainDocumentPart.Document.Body
            End Get
        End Property

        ''' <summary>The paragraphs, tables and other blocks of the main text.</summary>
        Friend Function StoryBlocks() As List(Of OpenXmlElement)
            Return Body.ChildElements.Where(Function(e) Not TypeOf e Is W.SectionProperties).ToList()
        End Function

        ''' <summary>Each section's properties, in order: those kept in the paragraph that ends a
        ''' section, then the last section's, kept at the end of the body.</summary>
        Friend Function SectionList() As List(Of W.SectionProperties)
            Dim list As List(Of W.SectionProperties) = StoryBlocks().Where(AddressOf Ends).Select(Function(p) p.GetFirstChild(Of W.ParagraphProperties).GetFirstChild(Of W.SectionProperties)).ToList()
            list.Add(Body.GetFirstChild(Of W.SectionProperties))
            Return list
        End Function

        ''' <summary>Whether the block is a paragraph that ends a section.</summary>
        Friend Shared Function Ends(b As OpenXmlElement) As Boolean
            Return TypeOf b Is W.Paragraph AndAlso b.GetFirstChild(Of W.ParagraphProperties)?.GetFirstChild(Of W.SectionProperties) IsNot Nothing
        End Function

        ''' <summary>The blocks of the section whose properties s are; none once it has been deleted.</summary>
        Friend Function BlocksOf(s As W.SectionProperties) As List(Of OpenXmlElement)
            Dim closing As OpenXmlElement = If(TypeOf s.Parent Is W.ParagraphProperties, s.Parent.Parent, Nothing)
            Dim current As New List(Of OpenXmlElement)
            If closing Is Nothing AndAlso s.Parent IsNot Body Then Return current
            For Each b As OpenXmlElement In StoryBlocks()
                current.Add(b)
                If b Is closing Then Return current
                If Ends(b) Then current = New List(Of OpenXmlElement)
            Next
            Return If(closing Is Nothing, current, New List(Of OpenXmlElement))
        End Function

        ''' <summary>The properties of the section that holds block b (the last section's for Nothing).</summary>
        Friend Function SectionAt(b As OpenXmlElement) As W.SectionProperties
            Dim e As OpenXmlElement = b
            Do While e IsNot Nothing AndAlso Not Ends(e)
                e = e.NextSibling()
            Loop
            Return If(e Is Nothing, Body.GetFirstChild(Of W.SectionProperties), e.GetFirstChild(Of W.ParagraphProperties).GetFirstChild(Of W.SectionProperties))
        End Function

        ''' <summary>The part (main document, header or footer) that holds element e.</summary>
        Friend Function PartOf(e As OpenXmlElement) As OpenXmlPart
            Dim root As OpenXmlElement = If(e.Ancestors().LastOrDefault(), e)
            Dim main As MainDocumentPart = Package.MainDocumentPart
            If main.Document Is root Then Return main
            Return main.HeaderParts.Cast(Of OpenXmlPart).Concat(main.FooterParts).First(Function(p) p.RootElement Is root)
        End Function

        ''' <summary>Numbers every drawing of the document anew, so that copies keep no one's number twice.</summary>
        Friend Sub RenumberDrawings()
            Dim main As MainDocumentPart = Package.MainDocumentPart
            Dim roots As New List(Of OpenXmlElement) From {main.Document}
            roots.AddRange(main.HeaderParts.Select(Function(p) p.Header))
            roots.AddRange(main.FooterParts.Select(Function(p) p.Footer))
            Dim n As UInteger = 0
            For Each d As DW.DocProperties In roots.SelectMany(Function(r) r.Descendants(Of DW.DocProperties)).ToList()
                n += 1UI
                d.Id = n
            Next
        End Sub

        Public ReadOnly Property Sections As Sections
            Get
                Return New Sections(Me)
            End Get
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return Range().Tables
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return Range().Fields
            End Get
        End Property

        ''' <summary>The whole main text; with Start and End (character positions, counted as Word
        ''' counts them), the paragraphs and tables that those characters fall in.</summary>
        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            If Start Is Nothing Then Return New Range(Me, AddressOf StoryBlocks)
            Dim s As Integer = CInt(Start), e As Integer = Global.System.Math.Max(s, CInt(If([End], Start)))
            Return New Range(Me, Function()
                                     Dim found As New List(Of OpenXmlElement)
                                     Dim pos As Integer = 0
                                     For Each b As OpenXmlElement In StoryBlocks()
                                         Dim len As Integer = Word.Range.TextOf(b).Length
                                         If pos <= e AndAlso pos + len > s Then found.Add(b)
                                         pos += len
                                     Next
                                     Return found
                                 End Function)
        End Function

        Public Sub Activate()
            App.Active = Me
        End Sub

        ''' <summary>Selects the whole main text.</summary>
        Public Sub [Select]()
            App.Selection.SetTo(Me, AddressOf StoryBlocks, False)
        End Sub

        Public Sub Save()
            If Not saved Then Throw New COMException("The document has no file name yet; use SaveAs.")
            SaveAs(name)
        End Sub

        ''' <summary>Writes the document to FileName as a Word package, whatever the name ends in.</summary>
        Public Sub SaveAs(FileName As Object)
            Using copy As New MemoryStream()
                Package.Clone(copy).Dispose()
                File.WriteAllBytes(CStr(FileName), copy.ToArray())
            End Using
            name = CStr(FileName)
            saved = True
        End Sub

        Public Sub SaveAs2(FileName As Object)
            SaveAs(FileName)
        End Sub

        ''' <summary>Closes without saving; unsaved changes are dropped.</summary>
        Public Sub Close()
            App.Documents.Remove(Me)
            Package.Dispose()
        End Sub
    End Class

    Public Class Window
        Public ReadOnly Property View As New View()
    End Class

    Public Class View
        Public Property Type As WdViewType = WdViewType.wdPrintView
    End Class

    Public Class Sections
        Implements IEnumerable(Of Section)
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property First As Section
            Get
                Return Enumerable.First(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Section
            Get
                Return New Section(doc, doc.SectionList()(Index - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Section) Implements IEnumerable(Of Section).GetEnumerator
            Return doc.SectionList().Select(Function(s) New Section(doc, s)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Section
        Private ReadOnly doc As Document
        Private ReadOnly props As W.SectionProperties

        Friend Sub New(doc As Document, props As W.SectionProperties)
            Me.doc = doc
            Me.props = props
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(doc, Function() doc.BlocksOf(props))
            End Get
        End Property

        Public ReadOnly Property Headers(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return New HeaderFooter(doc, props, True, Index)
            End Get
        End Property

        Public ReadOnly Property Footers(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return New HeaderFooter(doc, props, False, Index)
            End Get
        End Property
    End Class

    ''' <summary>A section's header or footer: the part that its own reference names, else the one it
    ''' takes over from the sections before it.</summary>
    Public Class HeaderFooter
        Private ReadOnly doc As Document
        Private ReadOnly props As W.SectionProperties
        Private ReadOnly isHeader As Boolean
        Private ReadOnly kind As W.HeaderFooterValues

        Friend Sub New(doc As Document, props As W.SectionProperties, isHeader As Boolean, index As WdHeaderFooterIndex)
            Me.doc = doc
            Me.props = props
            Me.isHeader = isHeader
            kind = If(index = WdHeaderFooterIndex.wdHeaderFooterFirstPage, W.HeaderFooterValues.First, W.HeaderFooterValues.Default)
        End Sub

        Private Function RefIn(s As W.SectionProperties) As W.HeaderFooterReferenceType
            Return s.Elements(Of W.HeaderFooterReferenceType).FirstOrDefault(Function(r) (TypeOf r Is W.HeaderReference) = isHeader AndAlso If(r.Type?.Value, W.HeaderFooterValues.Default) = kind)
        End Function

        Private Function Effective() As W.HeaderFooterReferenceType
            Dim all As List(Of W.SectionProperties) = doc.SectionList()
            For i As Integer = all.IndexOf(props) To 0 Step -1
                If RefIn(all(i)) IsNot Nothing Then Return RefIn(all(i))
            Next
            Return Nothing
        End Function

        Public ReadOnly Property Range As Range
            Get
                Return New Range(doc, Function()
                                          Dim r As W.HeaderFooterReferenceType = Effective()
                                          If r Is Nothing Then Return New List(Of OpenXmlElement)
                                          Return doc.Package.MainDocumentPart.GetPartById(r.Id).RootElement.ChildElements.ToList()
                                      End Function)
            End Get
        End Property

        ''' <summary>False gives the section its own copy of the header or footer it took over, so that
        ''' changing one leaves the other; True drops the section's own.</summary>
        Public Property LinkToPrevious As Boolean
            Get
                Return RefIn(props) Is Nothing AndAlso doc.SectionList().IndexOf(props) > 0
            End Get
            Set(value As Boolean)
                Dim own As W.HeaderFooterReferenceType = RefIn(props)
                If value Then
                    own?.Remove()
                    Return
                End If
                Dim from As W.HeaderFooterReferenceType = Effective()
                If own IsNot Nothing OrElse from Is Nothing Then Return
                Dim main As MainDocumentPart = doc.Package.MainDocumentPart
                Dim old As OpenXmlPart = main.GetPartById(from.Id)
                old.RootElement.Save()
                Dim copy As OpenXmlPart = If(isHeader, CType(main.AddNewPart(Of HeaderPart)(), OpenXmlPart), main.AddNewPart(Of FooterPart)())
                Using s As Stream = old.GetStream()
                    copy.FeedData(s)
                End Using
                For Each p As IdPartPair In old.Parts
                    copy.AddPart(p.OpenXmlPart, p.RelationshipId)
                Next
                For Each x As ExternalRelationship In old.ExternalRelationships
                    copy.AddExternalRelationship(x.RelationshipType, x.Uri, x.Id)
                Next
                For Each h As HyperlinkRelationship In old.HyperlinkRelationships
                    copy.AddHyperlinkRelationship(h.Uri, h.IsExternal, h.Id)
                Next
                Dim ref As W.HeaderFooterReferenceType = CType(from.CloneNode(True), W.HeaderFooterReferenceType)
                ref.Id = main.GetIdOfPart(copy)
                props.PrependChild(ref)
            End Set
        End Property
    End Class

    ''' <summary>A stretch of a document: some of its blocks (paragraphs, tables), a cell's content,
    ''' or a field's code or result.</summary>
    Public Class Range
        Friend ReadOnly Doc As Document
        Friend ReadOnly Blocks As Func(Of List(Of OpenXmlElement))
        Private ReadOnly cell As W.TableCell
        Private ReadOnly textGet As Func(Of String)
        Private ReadOnly textSet As Action(Of String)

        Friend Sub New(doc As Document, blocks As Func(Of List(Of OpenXmlElement)), Optional cell As W.TableCell = Nothing)
            Me.Doc = doc
            Me.Blocks = blocks
            Me.cell = cell
        End Sub

        Friend Sub New(doc As Document, textGet As Func(Of String), textSet As Action(Of String))
            Me.New(doc, Function() New List(Of OpenXmlElement))
            Me.textGet = textGet
            Me.textSet = textSet
        End Sub

        ''' <summary>A block's text as Word reads it: tabs, line breaks as Chr(11), each paragraph ending
        ''' in Chr(13), each cell and each row of a table in Chr(13) &amp; Chr(7).</summary>
        Friend Shared Function TextOf(b As OpenXmlElement) As String
            If TypeOf b Is W.Paragraph Then
                Dim t As New Global.System.Text.StringBuilder()
                For Each d As OpenXmlElement In b.Descendants()
                    If TypeOf d Is W.Text Then t.Append(d.InnerText)
                    If TypeOf d Is W.TabChar Then t.Append(vbTab)
                    If TypeOf d Is W.Break Then t.Append(Chr(11))
                Next
                Return t.Append(vbCr).ToString()
            ElseIf TypeOf b Is W.Table Then
                Return String.Concat(b.Elements(Of W.TableRow).Select(Function(r) String.Concat(r.Elements(Of W.TableCell).Select(Function(c) CellText(c))) & vbCr & Chr(7)))
            End If
            Return String.Concat(b.ChildElements.Select(AddressOf TextOf))
        End Function

        Private Shared Function CellText(c As W.TableCell) As String
            Return String.Concat(c.ChildElements.Select(AddressOf TextOf)) & Chr(7)
        End Function

        ''' <summary>Setting a cell's or a stretch's text puts one paragraph per Chr(13)-separated part
        ''' in place of what was there, in the first paragraph's formatting.</summary>
        Public Property Text As String
            Get
                If textGet IsNot Nothing Then Return textGet()
                Return String.Concat(Blocks().Select(AddressOf TextOf)) & If(cell Is Nothing, "", Chr(7))
            End Get
            Set(value As String)
                If textSet IsNot Nothing Then
                    textSet(value)
                    Return
                End If
                Dim old As List(Of OpenXmlElement) = Blocks()
                If old.Count = 0 AndAlso cell Is Nothing Then Return
                Dim first As W.Paragraph = old.OfType(Of W.Paragraph).FirstOrDefault()
                Dim made As List(Of W.Paragraph) = If(value, "").Split(CChar(vbCr)).Select(Function(line) NewParagraph(first, line)).ToList()
                Dim sect As W.SectionProperties = old.LastOrDefault()?.GetFirstChild(Of W.ParagraphProperties)?.GetFirstChild(Of W.SectionProperties)
                If sect IsNot Nothing Then
                    sect.Remove()
                    If made.Last().ParagraphProperties Is Nothing Then made.Last().PrependChild(New W.ParagraphProperties())
                    made.Last().ParagraphProperties.Append(sect)
                End If
                For Each p As W.Paragraph In made
                    If old.Count = 0 Then cell.Append(p) Else old(0).InsertBeforeSelf(p)
                Next
                For Each b As OpenXmlElement In old
                    b.Remove()
                Next
            End Set
        End Property

        ''' <summary>A paragraph holding text, in model's paragraph and first run formatting.</summary>
        Friend Shared Function NewParagraph(model As W.Paragraph, text As String) As W.Paragraph
            Dim p As New W.Paragraph()
            Dim pPr As W.ParagraphProperties = model?.ParagraphProperties
            If pPr IsNot Nothing Then
                p.Append(pPr.CloneNode(True))
                p.ParagraphProperties.RemoveAllChildren(Of W.SectionProperties)()
            End If
            If text <> "" Then p.Append(NewRun(text, model?.Descendants(Of W.RunProperties).FirstOrDefault()))
            Return p
        End Function

        ''' <summary>A run holding text, its line breaks as breaks, in the formatting rPr.</summary>
        Friend Shared Function NewRun(text As String, rPr As W.RunProperties) As W.Run
            Dim r As New W.Run()
            If rPr IsNot Nothing Then r.Append(rPr.CloneNode(True))
            Dim lines() As String = If(text, "").Split({vbCrLf, vbCr, vbLf, Chr(11)}, StringSplitOptions.None)
            For i As Integer = 0 To lines.Length - 1
                If i > 0 Then r.Append(New W.Break())
                r.Append(New W.Text(lines(i)) With {.Space = SpaceProcessingModeValues.Preserve})
            Next
            Return r
        End Function

        ''' <summary>Adds text at the end of the last paragraph.</summary>
        Public Sub InsertAfter(Text As String)
            Dim p As W.Paragraph = Blocks().OfType(Of W.Paragraph).LastOrDefault()
            If p Is Nothing Then Return
            p.Append(NewRun(Text, p.Descendants(Of W.RunProperties).LastOrDefault()))
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Doc, Blocks)
            End Get
        End Property

        ''' <summary>The tables among the blocks (not those nested in their cells).</summary>
        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(Doc, Blocks)
            End Get
        End Property

        ''' <summary>Every cell of the tables among the blocks, row by row.</summary>
        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(Doc, Blocks().OfType(Of W.Table).SelectMany(Function(t) t.Elements(Of W.TableRow)).SelectMany(Function(r) r.Elements(Of W.TableCell)))
            End Get
        End Property

        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(Me)
            End Get
        End Property

        Public Sub [Select]()
            Doc.App.Selection.SetTo(Doc, Blocks, False)
        End Sub
    End Class

    Public Class Fields
        Implements IEnumerable(Of Field)
        Private ReadOnly doc As Document
        Private ReadOnly blocks As Func(Of List(Of OpenXmlElement))

        Friend Sub New(doc As Document, blocks As Func(Of List(Of OpenXmlElement)))
            Me.doc = doc
            Me.blocks = blocks
        End Sub

        ''' <summary>Does nothing: there is no field engine to work results out, so each field keeps
        ''' the result stored in the file.</summary>
        Public Sub Update()
        End Sub

        ''' <summary>The fields in document order, nested ones after the field around them: simple
        ''' fields, and fields written as begin, code, separate, result and end runs.</summary>
        Public Function GetEnumerator() As IEnumerator(Of Field) Implements IEnumerable(Of Field).GetEnumerator
            Dim found As New List(Of Field)
            Dim open As New Stack(Of Field)
            For Each e As OpenXmlElement In blocks().SelectMany(Function(b) b.Descendants())
                If TypeOf e Is W.SimpleField Then
                    found.Add(New Field(doc, DirectCast(e, W.SimpleField)))
                ElseIf TypeOf e Is W.FieldChar AndAlso TypeOf e.Parent Is W.Run Then
                    Dim run As W.Run = DirectCast(e.Parent, W.Run)
                    Select Case DirectCast(e, W.FieldChar).FieldCharType.Value
                        Case W.FieldCharValues.Begin
                            open.Push(New Field(doc, run))
                            found.Add(open.Peek())
                        Case W.FieldCharValues.Separate
                            If open.Count > 0 Then open.Peek().Separate = run
                        Case W.FieldCharValues.End
                            If open.Count > 0 Then open.Pop().Finish = run
                    End Select
                ElseIf TypeOf e Is W.FieldCode AndAlso open.Count > 0 AndAlso open.Peek().Separate Is Nothing Then
                    open.Peek().CodeText &= e.InnerText
                End If
            Next
            Return found.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Field
        Private ReadOnly doc As Document
        Private ReadOnly simple As W.SimpleField
        Private ReadOnly begin As W.Run
        Friend Separate As W.Run
        Friend Finish As W.Run
        Friend CodeText As String = ""

        Friend Sub New(doc As Document, simple As W.SimpleField)
            Me.doc = doc
            Me.simple = simple
            CodeText = simple.Instruction?.Value
        End Sub

        Friend Sub New(doc As Document, begin As W.Run)
            Me.doc = doc
            Me.begin = begin
        End Sub

        ''' <summary>A merge field when its code's first word is MERGEFIELD.</summary>
        Public ReadOnly Property Type As WdFieldType
            Get
                Dim words() As String = If(CodeText, "").Trim().Split(" "c)
                Return If(words(0).Equals("MERGEFIELD", StringComparison.OrdinalIgnoreCase), WdFieldType.wdFieldMergeField, WdFieldType.wdFieldEmpty)
            End Get
        End Property

        ''' <summary>The field's code as the file holds it, such as " MERGEFIELD  Name ".</summary>
        Public ReadOnly Property Code As Range
            Get
                Return New Range(doc, Function() CodeText, Sub(v) Throw New NotSupportedException("A field's code is not changed here."))
            End Get
        End Property

        ''' <summary>The text the field shows; setting it replaces the shown runs with one run in the
        ''' first one's formatting.</summary>
        Public ReadOnly Property Result As Range
            Get
                Return New Range(doc, Function() String.Concat(ResultRuns().Select(Function(r) r.InnerText)), AddressOf SetResult)
            End Get
        End Property

        Private Function ResultRuns() As List(Of W.Run)
            If simple IsNot Nothing Then Return simple.Elements(Of W.Run).ToList()
            If Separate Is Nothing OrElse Finish Is Nothing Then Return New List(Of W.Run)
            Dim runs As List(Of W.Run) = begin.Ancestors().Last().Descendants(Of W.Run).ToList()
            Dim i As Integer = runs.IndexOf(Separate)
            Return runs.GetRange(i + 1, runs.IndexOf(Finish) - i - 1)
        End Function

        Private Sub SetResult(value As String)
            If simple Is Nothing AndAlso Finish Is Nothing Then Throw New COMException("The field has no end.")
            Dim old As List(Of W.Run) = ResultRuns()
            Dim r As W.Run = Word.Range.NewRun(value, If(old.FirstOrDefault()?.RunProperties, If(simple Is Nothing, begin.RunProperties, Nothing)))
            If simple IsNot Nothing Then
                simple.RemoveAllChildren()
                simple.Append(r)
                Return
            End If
            If Separate Is Nothing Then
                Separate = New W.Run(New W.FieldChar With {.FieldCharType = W.FieldCharValues.Separate})
                Finish.InsertBeforeSelf(Separate)
            End If
            Separate.InsertAfterSelf(r)
            For Each o As W.Run In old
                o.Remove()
            Next
        End Sub
    End Class

    Public Class Tables
        Implements IEnumerable(Of Table)
        Private ReadOnly doc As Document
        Private ReadOnly blocks As Func(Of List(Of OpenXmlElement))

        Friend Sub New(doc As Document, blocks As Func(Of List(Of OpenXmlElement)))
            Me.doc = doc
            Me.blocks = blocks
        End Sub

        Private Function List() As List(Of Table)
            Return blocks().OfType(Of W.Table).Select(Function(t) New Table(doc, t)).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Table
            Get
                Return List()(Index - 1)
            End Get
        End Property

        ''' <summary>A table of empty cells across the text width, put before the first block of Range.</summary>
        Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer) As Table
            Dim grid As New W.TableGrid()
            Dim t As New W.Table(New W.TableProperties(New W.TableWidth With {.Type = W.TableWidthUnitValues.Pct, .Width = "5000"}), grid)
            For c As Integer = 1 To NumColumns
                grid.Append(New W.GridColumn())
            Next
            For r As Integer = 1 To NumRows
                Dim row As New W.TableRow()
                For c As Integer = 1 To NumColumns
                    row.Append(New W.TableCell(New W.Paragraph()))
                Next
                t.Append(row)
            Next
            Dim at As OpenXmlElement = Range.Blocks().FirstOrDefault()
            If at Is Nothing Then doc.Body.PrependChild(t) Else at.InsertBeforeSelf(t)
            Return New Table(doc, t)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return List().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Table
        Private ReadOnly doc As Document
        Private ReadOnly el As W.Table

        Friend Sub New(doc As Document, el As W.Table)
            Me.doc = doc
            Me.el = el
        End Sub

        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(doc, el)
            End Get
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(el)
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(doc, Function() New List(Of OpenXmlElement) From {el})
            End Get
        End Property

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return Rows(Row).Cells(Column)
        End Function

        Public Sub Delete()
            Remove(el)
        End Sub

        ''' <summary>Takes a table out; a cell that held it keeps a paragraph, as every cell must end in one.</summary>
        Friend Shared Sub Remove(t As OpenXmlElement)
            Dim parent As OpenXmlElement = t.Parent
            t.Remove()
            If TypeOf parent Is W.TableCell AndAlso Not TypeOf parent.LastChild Is W.Paragraph Then parent.Append(New W.Paragraph())
        End Sub

        ''' <summary>Does nothing: the predefined table looks are Word's own and not in the file.</summary>
        Public Sub AutoFormat(Optional Format As Object = Nothing, Optional ApplyBorders As Object = Nothing, Optional ApplyShading As Object = Nothing, Optional ApplyFont As Object = Nothing, Optional ApplyColor As Object = Nothing)
        End Sub

        ''' <summary>Empties a cell, keeping its properties and its first paragraph's and run's formatting.</summary>
        Friend Shared Sub Clear(c As W.TableCell)
            Dim first As W.Paragraph = c.Elements(Of W.Paragraph).FirstOrDefault()
            Dim rPr As W.RunProperties = first?.Descendants(Of W.RunProperties).FirstOrDefault()
            Dim p As W.Paragraph = Word.Range.NewParagraph(first, "")
            If rPr IsNot Nothing Then p.Append(New W.Run(rPr.CloneNode(True)))
            For Each e As OpenXmlElement In c.ChildElements.Where(Function(x) Not TypeOf x Is W.TableCellProperties).ToList()
                e.Remove()
            Next
            c.Append(p)
        End Sub
    End Class

    Public Class Rows
        Private ReadOnly doc As Document
        Private ReadOnly tbl As W.Table

        Friend Sub New(doc As Document, tbl As W.Table)
            Me.doc = doc
            Me.tbl = tbl
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return tbl.Elements(Of W.TableRow).Count()
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Row
            Get
                Return New Row(doc, tbl.Elements(Of W.TableRow).ElementAt(Index - 1))
            End Get
        End Property

        Public ReadOnly Property Last As Row
            Get
                Return New Row(doc, tbl.Elements(Of W.TableRow).Last())
            End Get
        End Property

        ''' <summary>A row below the last, in its formatting, with empty cells.</summary>
        Public Function Add() As Row
            Dim last As W.TableRow = tbl.Elements(Of W.TableRow).Last()
            Dim r As W.TableRow = CType(last.CloneNode(True), W.TableRow)
            For Each c As W.TableCell In r.Elements(Of W.TableCell)
                Table.Clear(c)
            Next
            last.InsertAfterSelf(r)
            Return New Row(doc, r)
        End Function
    End Class

    Public Class Row
        Private ReadOnly doc As Document
        Private ReadOnly el As W.TableRow

        Friend Sub New(doc As Document, el As W.TableRow)
            Me.doc = doc
            Me.el = el
        End Sub

        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(doc, el.Elements(Of W.TableCell))
            End Get
        End Property

        Public Sub Delete()
            Remove(el)
        End Sub

        ''' <summary>Takes a row out, and its table with it when no row is left.</summary>
        Friend Shared Sub Remove(r As OpenXmlElement)
            Dim t As OpenXmlElement = r.Parent
            r.Remove()
            If t IsNot Nothing AndAlso Not t.Elements(Of W.TableRow).Any() Then Table.Remove(t)
        End Sub
    End Class

    Public Class Columns
        Private ReadOnly tbl As W.Table

        Friend Sub New(tbl As W.Table)
            Me.tbl = tbl
        End Sub

        ''' <summary>The table grid's columns, else the most cells in a row.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Dim grid As Integer = If(tbl.GetFirstChild(Of W.TableGrid)?.Elements(Of W.GridColumn).Count(), 0)
                Return If(grid > 0, grid, tbl.Elements(Of W.TableRow).Select(Function(r) r.Elements(Of W.TableCell).Count()).DefaultIfEmpty(0).Max())
            End Get
        End Property

        ''' <summary>A column to the right of the last, each new cell empty in the formatting of the
        ''' cell beside it.</summary>
        Public Sub Add()
            Dim grid As W.TableGrid = tbl.GetFirstChild(Of W.TableGrid)
            Dim lastCol As W.GridColumn = grid?.Elements(Of W.GridColumn).LastOrDefault()
            If lastCol IsNot Nothing Then lastCol.InsertAfterSelf(lastCol.CloneNode(True))
            For Each r As W.TableRow In tbl.Elements(Of W.TableRow)
                Dim lastCell As W.TableCell = r.Elements(Of W.TableCell).LastOrDefault()
                If lastCell Is Nothing Then Continue For
                Dim c As W.TableCell = CType(lastCell.CloneNode(True), W.TableCell)
                Table.Clear(c)
                lastCell.InsertAfterSelf(c)
            Next
        End Sub
    End Class

    Public Class Cells
        Implements IEnumerable(Of Cell)
        Private ReadOnly list As List(Of Cell)

        Friend Sub New(doc As Document, cells As IEnumerable(Of W.TableCell))
            list = cells.Select(Function(c) New Cell(doc, c)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Cell
            Get
                Return list(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator
            Return list.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Cell
        Private ReadOnly doc As Document
        Private ReadOnly el As W.TableCell

        Friend Sub New(doc As Document, el As W.TableCell)
            Me.doc = doc
            Me.el = el
        End Sub

        ''' <summary>The cell's content; its text ends in Chr(13) &amp; Chr(7).</summary>
        Public ReadOnly Property Range As Range
            Get
                Return New Range(doc, Function() el.ChildElements.Where(Function(e) Not TypeOf e Is W.TableCellProperties).ToList(), el)
            End Get
        End Property

        ''' <summary>Takes the cell out, the cells after it moving left; a row left with no cell goes too.</summary>
        Public Sub Delete()
            Dim r As OpenXmlElement = el.Parent
            el.Remove()
            If r IsNot Nothing AndAlso Not r.Elements(Of W.TableCell).Any() Then Row.Remove(r)
        End Sub
    End Class

    Public Class InlineShapes
        Private ReadOnly range As Range

        Friend Sub New(range As Range)
            Me.range = range
        End Sub

        ''' <summary>An OLE object is shown by the program that made its file, and there is none here:
        ''' a file that reads as a picture is put at the start of the range as a picture linked to the
        ''' file (LinkToFile:=True, as called), at its own size; any other file inserts nothing.</summary>
        Public Function AddOLEObject(Optional ClassType As Object = Nothing, Optional FileName As Object = Nothing, Optional LinkToFile As Object = Nothing, Optional DisplayAsIcon As Object = Nothing) As InlineShape
            Dim file As String = CStr(FileName)
            Dim cx, cy As Long
            Try
                Using s As FileStream = IO.File.OpenRead(file), img As Global.System.Drawing.Image = Global.System.Drawing.Image.FromStream(s, False, False)
                    cx = CLng(img.Width * 914400L / If(img.HorizontalResolution > 0, img.HorizontalResolution, 96))
                    cy = CLng(img.Height * 914400L / If(img.VerticalResolution > 0, img.VerticalResolution, 96))
                End Using
            Catch ex As ArgumentException
                Return New InlineShape(Nothing)
            End Try
            Dim p As W.Paragraph = range.Blocks().OfType(Of W.Paragraph).FirstOrDefault()
            If p Is Nothing Then Return New InlineShape(Nothing)
            Dim link As ExternalRelationship = range.Doc.PartOf(p).AddExternalRelationship("http://schemas.openxmlformats.org/officeDocument/2006/relationships/image", New Uri(Path.GetFullPath(file)))
            Dim name As String = Security.SecurityElement.Escape(Path.GetFileName(file))
            Dim xml As String = String.Format("<w:drawing xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main"" xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" xmlns:pic=""http://schemas.openxmlformats.org/drawingml/2006/picture"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"">" &
                "<wp:inline><wp:extent cx=""{0}"" cy=""{1}""/><wp:docPr id=""1"" name=""{2}""/><a:graphic><a:graphicData uri=""http://schemas.openxmlformats.org/drawingml/2006/picture"">" &
                "<pic:pic><pic:nvPicPr><pic:cNvPr id=""0"" name=""{2}""/><pic:cNvPicPr/></pic:nvPicPr><pic:blipFill><a:blip r:link=""{3}""/><a:stretch><a:fillRect/></a:stretch></pic:blipFill>" &
                "<pic:spPr><a:xfrm><a:off x=""0"" y=""0""/><a:ext cx=""{0}"" cy=""{1}""/></a:xfrm><a:prstGeom prst=""rect""><a:avLst/></a:prstGeom></pic:spPr></pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>",
                cx, cy, name, link.Id)
            Dim drawing As New W.Drawing(xml)
            p.Append(New W.Run(drawing))
            range.Doc.RenumberDrawings()
            Return New InlineShape(drawing.Inline)
        End Function
    End Class

    ''' <summary>A picture in the text; the scales are percentages of its own size.</summary>
    Public Class InlineShape
        Private ReadOnly inline As DW.Inline
        Private ReadOnly cx, cy As Long
        Private sw As Single = 100, sh As Single = 100

        Friend Sub New(inline As DW.Inline)
            Me.inline = inline
            If inline IsNot Nothing Then
                cx = inline.Extent.Cx.Value
                cy = inline.Extent.Cy.Value
            End If
        End Sub

        Public Property ScaleWidth As Single
            Get
                Return sw
            End Get
            Set(value As Single)
                sw = value
                Resize()
            End Set
        End Property

        Public Property ScaleHeight As Single
            Get
                Return sh
            End Get
            Set(value As Single)
                sh = value
                Resize()
            End Set
        End Property

        Private Sub Resize()
            If inline Is Nothing Then Return
            Dim w As Long = CLng(cx * sw / 100), h As Long = CLng(cy * sh / 100)
            inline.Extent.Cx = w
            inline.Extent.Cy = h
            Dim ext As A.Extents = inline.Descendants(Of A.Extents).First()
            ext.Cx = w
            ext.Cy = h
        End Sub
    End Class

    ''' <summary>The application's selection: some blocks of a document, or, collapsed, the point after
    ''' the last of them, where breaks and pastes go.</summary>
    Public Class Selection
        Private ReadOnly app As Application
        Private doc As Document
        Private blocks As Func(Of List(Of OpenXmlElement)) = Function() New List(Of OpenXmlElement)
        Private collapsed As Boolean

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Friend Sub SetTo(d As Document, b As Func(Of List(Of OpenXmlElement)), collapse As Boolean)
            doc = d
            blocks = b
            collapsed = collapse
        End Sub

        ''' <summary>Selects the whole main text of the active document.</summary>
        Public Sub WholeStory()
            Dim d As Document = app.ActiveDocument
            SetTo(d, AddressOf d.StoryBlocks, False)
        End Sub

        ''' <summary>Collapses the selection to the end of the active document's main text.</summary>
        Public Sub EndKey(Unit As WdUnits)
            Dim d As Document = app.ActiveDocument
            SetTo(d, AddressOf d.StoryBlocks, True)
        End Sub

        ''' <summary>Keeps a copy of the selected blocks on the application's clipboard.</summary>
        Public Sub Copy()
            app.Clipboard = If(collapsed, New List(Of OpenXmlElement), blocks().Select(Function(b) b.CloneNode(True)).ToList())
        End Sub

        ''' <summary>The text up to the insertion point ends a section with the properties that its
        ''' section had; after it a new section starts on the next page in an empty paragraph, its
        ''' headers and footers linked to the previous section's.</summary>
        Public Sub InsertBreak(Type As WdBreakType)
            Dim last As OpenXmlElement = blocks().LastOrDefault()
            Dim sect As W.SectionProperties = doc.SectionAt(last)
            Dim p As W.Paragraph = TryCast(last, W.Paragraph)
            If p Is Nothing OrElse Document.Ends(p) Then
                p = New W.Paragraph()
                If last Is Nothing Then doc.Body.PrependChild(p) Else last.InsertAfterSelf(p)
            End If
            If p.ParagraphProperties Is Nothing Then p.PrependChild(New W.ParagraphProperties())
            p.ParagraphProperties.Append(sect.CloneNode(True))
            sect.RemoveAllChildren(Of W.HeaderReference)()
            sect.RemoveAllChildren(Of W.FooterReference)()
            sect.RemoveAllChildren(Of W.SectionType)()
            Dim kind As New W.SectionType With {.Val = W.SectionMarkValues.NextPage}
            Dim before As OpenXmlElement = sect.ChildElements.LastOrDefault(Function(c) TypeOf c Is W.FootnoteProperties OrElse TypeOf c Is W.EndnoteProperties)
            If before Is Nothing Then sect.PrependChild(kind) Else before.InsertAfterSelf(kind)
            Dim fresh As New W.Paragraph()
            p.InsertAfterSelf(fresh)
            SetTo(doc, Function() New List(Of OpenXmlElement) From {fresh}, True)
        End Sub

        ''' <summary>Puts copies of the clipboard's blocks after the insertion point, in place of the
        ''' paragraph there when that is empty, formatted as they were.</summary>
        Public Sub PasteAndFormat(Type As WdRecoveryType)
            Dim copies As List(Of OpenXmlElement) = app.Clipboard.Select(Function(b) b.CloneNode(True)).ToList()
            If copies.Count = 0 Then Return
            Dim at As OpenXmlElement = blocks().LastOrDefault()
            If at Is Nothing Then
                For Each c As OpenXmlElement In copies
                    doc.Body.GetFirstChild(Of W.SectionProperties).InsertBeforeSelf(c)
                Next
            ElseIf TypeOf at Is W.Paragraph AndAlso Not Document.Ends(at) AndAlso Not at.ChildElements.Any(Function(c) Not TypeOf c Is W.ParagraphProperties) AndAlso TypeOf copies.Last() Is W.Paragraph Then
                For Each c As OpenXmlElement In copies
                    at.InsertBeforeSelf(c)
                Next
                at.Remove()
            Else
                For Each c As OpenXmlElement In Enumerable.Reverse(copies)
                    at.InsertAfterSelf(c)
                Next
            End If
            doc.RenumberDrawings()
            Dim lastCopy As OpenXmlElement = copies.Last()
            SetTo(doc, Function() New List(Of OpenXmlElement) From {lastCopy}, True)
        End Sub

        ''' <summary>Deletes the selected blocks. A section whose blocks all go goes with them; when
        ''' that is the last section, the one before becomes the last; an emptied document keeps one
        ''' empty paragraph.</summary>
        Public Sub Delete()
            If collapsed Then Return
            Dim gone As List(Of OpenXmlElement) = blocks()
            Dim endsStory As Boolean = gone.Count > 0 AndAlso gone.Last() Is doc.StoryBlocks().Last()
            For Each b As OpenXmlElement In gone
                b.Remove()
            Next
            Dim before As OpenXmlElement = doc.StoryBlocks().LastOrDefault()
            If before Is Nothing Then
                doc.Body.PrependChild(New W.Paragraph())
            ElseIf endsStory AndAlso Document.Ends(before) Then
                Dim s As W.SectionProperties = before.GetFirstChild(Of W.ParagraphProperties).GetFirstChild(Of W.SectionProperties)
                doc.Body.GetFirstChild(Of W.SectionProperties).Remove()
                s.Remove()
                doc.Body.Append(s)
            End If
            SetTo(doc, AddressOf doc.StoryBlocks, True)
        End Sub
    End Class

End Namespace
