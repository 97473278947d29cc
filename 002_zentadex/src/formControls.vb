''' <summary>
''' Keeps the size and place of the dialogs that Utils shows (their files are 003's, linked into
''' this project) between uses. getsetForm saves (mode True) or restores (mode False)
''' "width{height{x{y" under "Forms", keyed by the form's name plus formSuffix. These dialogs ask
''' only for the form itself (resizeFormOnly), so the other options are taken and not used.
''' </summary>
Public Class formControls
    Public Enum setFormLocationType
        resizeFormOnly = 1
    End Enum

    Public Shared Function getsetForm(ByRef form As Form, mode As Boolean, Optional locationOnly As setFormLocationType = setFormLocationType.resizeFormOnly, Optional setData As Boolean = True, Optional selectDataGridRowsOnly As Boolean = False, Optional projSpecific As Boolean = False, Optional formSuffix As String = "", Optional fillLists As Boolean = False, Optional mustContainControl As String = Nothing)
        Dim setStr As Object = form.Width & "{" & form.Height & "{" & form.Location.X & "{" & form.Location.Y
        Utils.getSetStrVar("Forms", setStr, form.Name & formSuffix, mode, "")
        If mode Then Return Nothing
        ' Nothing saved yet reads as "", and the form keeps its designed size and place.
        Dim vals() As String = CStr(setStr).Split("{"c)
        If vals.Length < 4 Then Return Nothing
        form.Size = New Size(CInt(vals(0)), CInt(vals(1)))
        form.StartPosition = FormStartPosition.Manual
        form.Location = New Point(CInt(vals(2)), CInt(vals(3)))
        Return Nothing
    End Function
End Class

Partial Module ExtensionsModule
    ''' <summary>Brings the form to the front, keeps it above other windows and focuses it.</summary>
    Public Sub myBringToFront(f As Form)
        f.BringToFront()
        f.TopMost = True
        f.Focus()
    End Sub
End Module
