''' <summary>
''' The start of BelnoRio-Analyse. /1"log path", as 003's startAnalyse passes it (several /1, or
''' paths joined with "{", for several logs), opens AnalyseForm on that log. A run without the form
''' takes /totals /weekly /daily for the reports, /notepad /excel to open the report, /datep /dates
''' for the date before or after its name and /out"folder" for its folder: any of these hands the
''' run to AnalyseForm.cmdLine.
''' </summary>
Module Program
    <STAThread>
    Sub Main(ByVal args() As String)
        Dim logs As New List(Of String)
        Dim switches As New List(Of String)
        For Each arg As String In args
            If arg.StartsWith("/1") Then
                logs.Add(arg.Substring(2).Trim(""""c))
            Else
                If arg.ToLower.StartsWith("/out") Then AnalyseForm.exportFolder = arg.Substring(4).Trim(""""c)
                switches.Add(arg.ToLower)
            End If
        Next
        If switches.Count > 0 Then
            AnalyseForm.cmdLine(logs.ToArray, switches.Contains("/totals"), switches.Contains("/weekly"), switches.Contains("/daily"),
                                switches.Contains("/notepad"), switches.Contains("/excel"), switches.Contains("/datep"), switches.Contains("/dates"))
            Return
        End If
        Application.EnableVisualStyles()
        ' A dialog, as its Cancel button (DialogResult.Cancel) closes it.
        Call New AnalyseForm(False, If(logs.Count > 0, String.Join("{", logs), Nothing)).ShowDialog()
    End Sub
End Module
