' Adds a 3-by-4 Word table at the start of activedocument, numbers its cells and applies a
' built-in colorful format.
Imports Autodesk.Revit.UI
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class roomData
	Implements IExternalCommand
	
	Public Sub CreateNewTable()
	
		' Create a new table having 3 rows and 4 columns.
		Dim oTable As Word.Table

		With activedocument
		oTable = .Tables.Add(.Range(0, 0), 3, 4)

		Dim j As Integer
		j = 1
		' Cells are visited row by row, so the last one reads Cell 12.
		For Each cell As Word.Cell In oTable.Range.Cells
			cell.Range.InsertAfter("Cell " & j)
			j += 1
		Next

		oTable.AutoFormat(Word.WdTableFormat.wdTableFormatColorful2, True, , True, True)
		End With
	End Sub
End Class
