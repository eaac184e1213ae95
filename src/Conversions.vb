Module Conversions

    ''' <summary>
    ''' Turns received or sent bytes into text, one character a byte. Ctrl+Z (26), the end of a
    ''' certificate, reads "<EOF>" so the read timers can find it in the text.
    ''' </summary>
    Public Function ByteToAscii(ByVal bytes() As Byte) As String
        Dim text As New System.Text.StringBuilder
        For Each b As Byte In bytes
            If b = 26 Then
                text.Append("<EOF>")
            Else
                text.Append(ChrW(b))
            End If
        Next
        Return text.ToString()
    End Function

End Module
