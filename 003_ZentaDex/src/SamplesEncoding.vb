Imports System.Text

Public Class SamplesEncoding

    Public Shared Sub Main()
        Dim msg As String = ""
        msg &= "CodePage identifier and name     " & vbCrLf
        msg &= "BrDisp   BrSave   " & vbCrLf
        msg &= "MNDisp   MNSave   " & vbCrLf
        msg &= "1-Byte   ReadOnly " & vbCrLf
        ' Each line gives code page and name, then the six flags in the header order.
        For Each ei As EncodingInfo In System.Text.Encoding.GetEncodings()
            Dim e As Encoding = ei.GetEncoding()
            msg &= (CStr(ei.CodePage) & ":" & ei.Name & ",")
            ' Display the properties indicating how the encoding is handled.
            msg &= (CStr(e.IsBrowserDisplay) & ":" & CStr(e.IsBrowserSave) & ":")
            msg &= (CStr(e.IsMailNewsDisplay) & ":" & CStr(e.IsMailNewsSave) & ":")
            msg &= (CStr(e.IsSingleByte) & ":" & CStr(e.IsReadOnly) & vbCrLf)
        Next
        MsgBox(msg)
        Main1("")
    End Sub 'Main

    Public Shared Sub Main1(Optional ByVal str As String = "")
        ' ChrW(928) is outside ASCII, so it shows as "?" after conversion. A blank or whitespace
        ' argument keeps this default.
        Dim unicodeString As String = "This string contains the unicode character Pi (" & ChrW(928) & ")"
        If Not String.IsNullOrWhiteSpace(str) Then
            unicodeString = str
        End If

        ' Create two different encodings.
        Dim ascii As Encoding = Encoding.ASCII
        Dim unicode As Encoding = Encoding.Unicode

        ' Convert the string into a byte array.
        Dim unicodeBytes As Byte() = unicode.GetBytes(unicodeString)

        ' Perform the conversion from one encoding to the other.
        Dim asciiBytes As Byte() = Encoding.Convert(unicode, ascii, unicodeBytes)

        ' Convert the new byte[] into a char[] and then into a string.
        ' This is a slightly different approach to converting to illustrate
        ' the use of GetCharCount/GetChars.
        Dim asciiChars(ascii.GetCharCount(asciiBytes, 0, asciiBytes.Length) - 1) As Char
        ascii.GetChars(asciiBytes, 0, asciiBytes.Length, asciiChars, 0)
        Dim asciiString As New String(asciiChars)

        ' Display the strings created before and after the conversion.

        str = "Original string: " & unicodeString & vbCrLf
        str &= "Ascii converted string:" & asciiString & vbCrLf
        MsgBox(str)

    End Sub

    Public Shared Function StripUnicodeQuotes(ByVal str As String) As String
        ' Create two different encodings.
        Dim ascii As Encoding = Encoding.ASCII
        Dim unicode As Encoding = Encoding.Unicode

        ' Convert the string into a byte array.
        Dim unicodeBytes As Byte() = unicode.GetBytes(str)
        Dim nBytes As New List(Of Byte)

        ' UTF-16 little-endian stores each character as two bytes, low byte first. Stepping by two
        ' walks one character at a time.
        For i As Integer = 0 To unicodeBytes.Count - 2 Step 2
            Dim b1 = unicodeBytes(i)
            Dim b2 = unicodeBytes(i + 1)
            ' A nonzero high byte means a code point above 255, which becomes a double quote (34).
            ' For example, U+03C0 (bytes C0 03) becomes 22 00. Each half of a surrogate pair is
            ' replaced separately, so it yields two quotes.
            If b2 <> 0 Then
                b1 = 34
                b2 = 0
            End If
            ' Characters 128 to 255 have a zero high byte, so they are kept here and the ASCII
            ' conversion turns them into "?".
            nBytes.Add(b1)
            nBytes.Add(b2)
        Next

        ' Perform the conversion from one encoding to the other.
        Dim asciiBytes As Byte() = Encoding.Convert(unicode, ascii, nBytes.ToArray)

        ' Convert the new byte[] into a char[] and then into a string.
        ' This is a slightly different approach to converting to illustrate
        ' the use of GetCharCount/GetChars.
        Dim asciiChars(ascii.GetCharCount(asciiBytes, 0, asciiBytes.Length) - 1) As Char
        ascii.GetChars(asciiBytes, 0, asciiBytes.Length, asciiChars, 0)
        Dim asciiString As New String(asciiChars)
        Return asciiString
    End Function

End Class
