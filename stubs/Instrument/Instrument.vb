' Stand-in for the instrument: socat runs it on the other end of a serial link, with the link as
' its standard input and output. It holds one certificate, first read from the PEM file named on
' its command line, and answers the certificate commands from what it is sent.
Module Instrument

    Private ReadOnly output As IO.Stream = Console.OpenStandardOutput()

    Sub Main(args As String())
        Dim certificate As Byte() = IO.File.ReadAllBytes(args(0))
        Dim lastWhole As Boolean = False
        Dim expected As Integer = -1 ' the length that C0011 announced while its file comes in
        Dim frame As New List(Of Byte)
        Dim input As IO.Stream = Console.OpenStandardInput()
        Dim value As Integer = input.ReadByte()

        Do While value >= 0
            If expected >= 0 Then
                If value = 26 Then
                    certificate = frame.ToArray()
                    lastWhole = certificate.Length = expected
                    expected = -1
                    frame.Clear()
                Else
                    frame.Add(CByte(value))
                End If
            ElseIf value = 2 Then
                frame.Clear()
            ElseIf value = 13 Then
                Dim command As String = Encoding.ASCII.GetString(frame.ToArray())
                frame.Clear()
                If command = "C0010" Then
                    Send("C0010")
                    ' The program keeps the body only once its second read timer runs.
                    Threading.Thread.Sleep(3000)
                    output.Write(certificate, 0, certificate.Length)
                    output.WriteByte(26)
                    output.Flush()
                ElseIf command.StartsWith("C0011i") AndAlso command.Length = 10 Then
                    Send("C0011")
                    expected = Integer.Parse(command.Substring(6))
                ElseIf command = "M0010" Then
                    Send(If(lastWhole, "M0010i0", "M0010i1"))
                End If
            Else
                frame.Add(CByte(value))
            End If
            value = input.ReadByte()
        Loop
    End Sub

    Private Sub Send(reply As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(Chr(2) & reply & Chr(13))
        output.Write(bytes, 0, bytes.Length)
        output.Flush()
    End Sub

End Module
