' Builds a mailto URI from an address plus an optional subject and body, percent-encoding both,
' and passes it to Process.Start so the shell opens the default mail handler. It returns False
' only when starting the process throws.
Imports System.Diagnostics

Public Class Sendmail

    Public Shared Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "", Optional ByVal attachment As String = "", Optional ByVal ccEmail As String = "") As Boolean
        Dim ReturnValue As Boolean = True

        Dim strMailTo As String = EmailAddress

        ' The prefix test is case-insensitive, so "MAILTO:a@b" is kept as is rather than prefixed
        ' twice.
        If LCase(Left(strMailTo, 7)) <> "mailto:" Then
            strMailTo = "mailto:" & strMailTo
        End If

        If Subject <> "" Then
            strMailTo &= "?subject=" & System.Uri.EscapeDataString(Subject)
        End If

        If Body <> "" Then
            ' The body is joined with "?" when there is no subject and with "&" after one.
            strMailTo &= IIf(Subject = "", "?", "&").ToString
            ' The body is percent-encoded, so "a&b" becomes body=a%26b.
            strMailTo &= "body=" & System.Uri.EscapeDataString(Body)
        End If

        Try
            Process.Start(strMailTo)
        Catch
            ReturnValue = False
        End Try

        Return ReturnValue

    End Function

End Class
