Imports System.IO
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.Attributes
Imports autodesk.revit.DB
Imports Autodesk.Revit.UI
Imports Microsoft.Win32


''' <summary>
''' Ribbon command for user add-in slot 1; it only forwards its slot number to the shared userAddin
''' routine, which does all the work.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin1
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData

    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, _
      ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        ' The slot number selects the row of Command.userAddins that describes this button's
        ' action.
        userAddin(1)
    End Function
    ''' <summary>
    ''' Builds the slot's command string from its template, then carries it out according to the
    ''' action name in column 0. Returns False when a check fails, otherwise whatever Shell or
    ''' ArExplorer returns.
    ''' </summary>
    Public Shared Function userAddin(i As Integer)

        ' Column 2 holds the template, which may contain {Name{ tokens to fill in from the model.
        Dim cs As String = Command.userAddins(i, 2)
        ' Must run before MYactiveDoc and MYactiveApp are read below.
        setActiveDoc()

        ' The Project Information element is where chkRepVar looks up values for the remaining
        ' tokens.
        Dim e As Element = Utils.GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
        Dim CurrentFPath As String = MYactiveDoc.doc.PathName
        If MYactiveDoc.doc.IsWorkshared Then
            Dim centralPath As ModelPath = MYactiveDoc.doc.GetWorksharingCentralModelPath
            ' A workshared model stands for its central file: a server-based central gives its
            ' server path, any other gives the user-visible path.
            CurrentFPath = If(centralPath.ServerPath, centralPath.CentralServerPath, ModelPathUtils.ConvertModelPathToUserVisiblePath(centralPath))
        End If

        ' The built-in {File{ and {File Path{ tokens are replaced before chkRepVar runs, so they
        ' are never looked up as project parameters.
        Dim csf As String = cs.Replace("{File{", CurrentFPath) 'fullfilepath
        Dim cda As String = Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, True, False) 'filepath
        csf = csf.Replace("{File Path{", cda)

        'then for anything remaining
        csf = chkRepVar(csf, e, "{")
        ' Nothing means a missing parameter was just created (its value is still blank) or could
        ' not be created, so the action is not run.
        If csf Is Nothing Then
            MsgBox("Please set the project parameters as used in " & cs)
            Return False
        End If


        ' Lower-casing makes the action names below match regardless of how the table spells them.
        Dim sName As String = Command.userAddins(i, 0).ToLower
        Select Case sName
            Case "explore"

                ' This tests the raw template, not csf, so the keywords file and filepath work
                ' only when they are the whole template.
                Select Case cs.ToLower
                    Case Is = "file"
                        If String.IsNullOrWhiteSpace(CurrentFPath) Then
                            MsgBox("The current file must be saved first")
                            Return False
                        End If

                        If Not File.Exists(CurrentFPath) Then
                            MsgBox("The file " & wrap(CurrentFPath, False, False, ",") & " cannot be found.")
                            Return False
                        Else
                            ArExplorerSelFile(CurrentFPath, 0)
                        End If
                    ' Opens the folder of the local file, which is cda, not the central path.
                    Case Is = "filepath", "file path"
                        If String.IsNullOrWhiteSpace(cda) Then
                            MsgBox("The current file must be saved first")
                            Return False
                        End If

                        If Not Directory.Exists(cda) Then
                            MsgBox("The file " & wrap(cda, False, False, ",") & " cannot be found.")
                            Return False
                        Else
                            ArExplorer(cda)
                        End If
                    Case Else
                        ' A drive colon or a leading double backslash marks the path as absolute.
                        ' Anything else is appended directly to cda, with no separator added here.
                        If csf.Contains(":") Or csf.Contains("\\") Then
                            Return ArExplorer(csf)

                        Else
                            Return ArExplorer(cda & csf)

                        End If
                End Select
            Case "file"
                ' Both the bare and the quoted form of the path are tried.
                If File.Exists(csf) Or File.Exists("""" + csf + """") Then
                    ' cmd /c opens the file with its associated program, in a hidden console
                    ' window.
                    Return Shell("cmd /c """ & csf & """", AppWinStyle.Hide)
                Else
                    MsgBox("File " & csf & " does not exist.")

                End If


            Case "cmd", "command"
                ' Runs the filled-in string as a console command without checking that anything
                ' exists.
                Return Shell("cmd /c """ & csf & """", AppWinStyle.Hide)

            Case "internet", "web", "http" 'the website may already be specified in css or may need to be filled in here
                Dim strProgId As String = Nothing
                ' The default browser is found through the .htm association: the user's own choice
                ' first, then the machine-wide default of HKCR\.htm.
                Using choiceKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.htm\UserChoice")
                    If choiceKey IsNot Nothing Then strProgId = CStr(choiceKey.GetValue("Progid"))
                End Using
                If String.IsNullOrEmpty(strProgId) Then
                    Using extKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(".htm")
                        If extKey IsNot Nothing Then strProgId = CStr(extKey.GetValue(""))
                    End Using
                End If

                Dim strCmd As String = Nothing
                If Not String.IsNullOrEmpty(strProgId) Then
                    ' The ProgId's open command holds the browser command line.
                    Using cmdKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(strProgId & "\Shell\open\command")
                        If cmdKey IsNot Nothing Then strCmd = CStr(cmdKey.GetValue(""))
                    End Using
                End If
                If strCmd Is Nothing Then
                    MsgBox("No default web browser could be found.")
                    Return False
                End If

                Dim strCmdRev As String = strCmd.Replace("%1", csf)


                ' An unchanged string means the command had no %1, so the address is added to the
                ' end instead.
                If strCmd = strCmdRev Then
                    Return Shell(strCmdRev & " " & csf, AppWinStyle.NormalFocus)

                Else
                    Return Shell(strCmdRev, AppWinStyle.NormalFocus)

                End If


        End Select

    End Function

    ''' <summary>
    ''' Replaces each pair-delimited token, such as {Job No{, with the value of the project
    ''' parameter Job No on element e. Returns inStr unchanged when there is no delimiter, and
    ''' Nothing when a parameter was created or creation failed.
    ''' </summary>
    Public Shared Function chkRepVar(inStr As String, e As Element, Optional delimChar As String = "{") As String
        If Not inStr.Contains(delimChar) Then
            Return inStr
        End If

        Dim outStr As String = inStr
        Dim cnt As Integer = 0
        Dim startPos As Integer = -1
        Dim endPos As Integer = 0
        ' A token needs at least two characters, so there are at most Length\2 tokens. The extra
        ' slot VB adds to the array means a Nothing always follows the last token.
        Dim vars(outStr.Length \ 2) As String

        ' Delimiters are paired in order: the first opens a token, the second closes it. A final
        ' unpaired delimiter is ignored.
        For p As Integer = 0 To outStr.Count - 1
            If outStr(p) = delimChar Then
                If startPos = -1 Then
                    startPos = p
                Else
                    endPos = p
                    ' Mid is 1-based, so the token keeps both delimiters. For "a{X{b", startPos 1
                    ' and endPos 3 give Mid(s, 2, 3) = "{X{".
                    vars(cnt) = Mid(outStr, startPos + 1, endPos - startPos + 1)
                    startPos = -1
                    endPos = 0
                    cnt += 1
                End If
            End If
        Next

        Dim j As Integer = 0
        Dim msgStr As String = ""
        Dim ans As Integer = -1
        Dim created As Boolean = False

        ' The loop stops at the first empty slot, which is the end of the tokens found.
        Do While vars(j) IsNot Nothing
            ' Removes the delimiters from both ends, so "{Job No{" gives the parameter name "Job
            ' No".
            Dim parName As String = vars(j).Trim(CChar(delimChar))
            Dim parVal As String = Utils.GetSetParVal(e, parName, "NotSet", False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
            ' GetSetParVal returns "NotFound" when the element has no such parameter.
            If parVal <> "NotFound" Then
                ' Replace changes every occurrence, so a token that appears twice is filled on its
                ' first entry, and its later entry finds nothing left to change.
                outStr = outStr.Replace(vars(j), parVal)
            Else
                ' The user is asked only once. That one answer then applies to every later missing
                ' parameter.
                If ans = -1 Then
                    ans = CInt(MsgBox("The parameter " & parName & " has not been found." & vbCrLf & "Do you want to create it and any others required?", MsgBoxStyle.YesNo))
                End If
                If ans = MsgBoxResult.Yes Then
                    ' Each missing name becomes a shared project parameter of text type. One
                    ' failure stops the whole routine.
                    If Not Utils.chkCreateSharedProjectParameterForge(parName, True, SpecTypeId.String.Text, True, False, BuiltInParameterGroup.INVALID) Then
                        msgStr = msgStr & "Unable to create shared project parameter " & parName
                        MsgBox(msgStr)
                        Return Nothing
                    End If
                    msgStr = msgStr & "Parameter " & parName & " created. You will need to set the value in Project Information."
                    created = True
                End If
            End If
            j += 1
        Loop

        ' If the user answered No, outStr still contains the unfilled tokens and is returned as it
        ' is.
        If created Then
            Return Nothing
        Else
            Return outStr
        End If
    End Function


End Class


''' <summary>
''' Slot 2 command; like every slot class, it passes its own number to userAddin1.userAddin.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin2
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, _
      ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(2)
    End Function
End Class


''' <summary>
''' Slot 3 command, run through the same template and action table row 3.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin3
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData

    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(3)
    End Function
End Class


''' <summary>
''' Slot 4 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin4
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(4)
    End Function
End Class


''' <summary>
''' Slot 5 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin5
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(5)
    End Function
End Class


''' <summary>
''' Slot 6 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin6
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute
        userAddin1.userAddin(6)


    End Function
End Class


''' <summary>
''' Slot 7 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin7
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(7)
    End Function
End Class

''' <summary>
''' Slot 8 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin8
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute

        userAddin1.userAddin(8)
    End Function
End Class


''' <summary>
''' Slot 9 command.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin9
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute
        userAddin1.userAddin(9)


    End Function
End Class


''' <summary>
''' Slot 10 command; it reads row 10 of Command.userAddins.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class userAddin10
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute( _
      ByVal commandData As ExternalCommandData, _
      ByRef message As String, ByVal elements As ElementSet) _
      As Result Implements IExternalCommand.Execute
        userAddin1.userAddin(10)

    End Function
End Class
