' Test command that loads one family file from a fixed path inside a single transaction and shows
' the load result in a message box. Two flags select whether existing parameter values are
' overwritten and whether one named type or the whole family is loaded. Execute passes True and
' False, so only the overwrite, whole-family path runs from the command.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class testfam
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application

    ''' <summary>
    ''' Stores the application and active UI document in the shared fields before loading, because
    ''' loadFams reads mdoc.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) _
                            As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        loadFams(True, False)
        Return Result.Succeeded
    End Function
    Dim rowSplitChar As String = vbCrLf
    Dim fieldSplitChar As String = "{"
    Private Function loadFams(OverWritePars As Boolean, cbtypes As Boolean) As String

        Dim famsym As FamilySymbol = Nothing
        Dim fam As Family = Nothing
        Dim rfa As String = "c:\temp\Single-Flush.rfa"
        Dim typename As String = "36"" x 84"""
        ' The transaction is committed whether or not the file exists; when the file is missing
        ' nothing is loaded and no message appears.
        Using t1 As New Transaction(mdoc.Document, "Reload")
        t1.Start()
        If IO.File.Exists(rfa) Then
            Dim f As Boolean
            If OverWritePars Then
                Dim eventHandler As New ArFamilyLoadOptionsOverwritePars1
                If cbtypes Then
                    ' LoadFamilySymbol brings in only the type named by typename and returns it
                    ' through famsym, which is then passed to myActivate.
                    f = mdoc.Document.LoadFamilySymbol(rfa, typename, eventHandler, famsym)
                    ExtensionsModule.myActivate(famsym)
                    MsgBox("Overwrite Pars - Specific Type. Result is " & f)
                Else
                    f = mdoc.Document.LoadFamily(rfa, eventHandler, fam)
                    MsgBox("Overwrite Pars - Entire Family. Result is " & f)
                End If
            Else
                Dim eventHandler As New ArFamilyLoadOptionsNoOverwrite1
                If cbtypes Then
                    f = mdoc.Document.LoadFamilySymbol(rfa, typename, eventHandler, famsym)
                    ExtensionsModule.myActivate(famsym)
                    MsgBox("NO Overwrite Pars - Specific Type. Result is " & f)
                Else
                    f = mdoc.Document.LoadFamily(rfa, eventHandler, fam)
                    MsgBox("NO Overwrite Pars - Entire Family. Result is " & f)
                End If
            End If
        End If
        t1.Commit()
        End Using
        Return Nothing
    End Function


End Class
''' <summary>
''' No-overwrite load options used by this test; they behave like ArFamilyLoadOptionsNoOverwrite and
''' return True to continue loading with the existing parameter values.
''' </summary>
Public Class ArFamilyLoadOptionsNoOverwrite1
    Implements Autodesk.Revit.DB.IFamilyLoadOptions

    Public Function OnFamilyFound(
                    ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnFamilyFound
        overwriteParameterValues = False
        Return True
    End Function


    Public Function OnSharedFamilyFound(
                    ByVal sharedFamily As Family,
                    ByVal familyInUse As Boolean,
                    ByRef source As FamilySource,
                    ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnSharedFamilyFound
        overwriteParameterValues = False
        Return True
    End Function
End Class
''' <summary>
''' Overwrite load options used by this test; they behave like ArFamilyLoadOptionsOverwritePars and
''' replace existing parameter values with those from the file.
''' </summary>
Public Class ArFamilyLoadOptionsOverwritePars1
    Implements Autodesk.Revit.DB.IFamilyLoadOptions

    Public Function OnFamilyFound(
                    ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnFamilyFound
        overwriteParameterValues = True
        Return True
    End Function


    Public Function OnSharedFamilyFound(
                    ByVal sharedFamily As Family,
                    ByVal familyInUse As Boolean,
                    ByRef source As FamilySource,
                    ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnSharedFamilyFound
        overwriteParameterValues = True
        Return True
    End Function
End Class
