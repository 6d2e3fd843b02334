' Stand-in for the KV PLC on the network, which this machine can't have. Not the PLC's code: it
' listens on 127.0.0.1 at the port given on its command line, takes the host-link write command
' "WRS DM<n>.H <count> <word> ..." ended by CR, keeps the DM words, prints each write as the DM
' number and the text its words hold (two characters a word, first in the upper byte) and answers
' OK; any other command is answered E1.
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module KV

    Private ReadOnly dm As New Dictionary(Of Integer, Integer)

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("KV listening on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                serve(client.GetStream())
            End Using
        Loop
    End Sub

    ''' <summary>Answers each command, up to its CR, until the client closes.</summary>
    Private Sub serve(ByVal stream As NetworkStream)
        Dim command As New List(Of Byte)
        Dim b As Integer = stream.ReadByte()
        Do While b >= 0
            If b = 13 Then
                Dim reply() As Byte = Encoding.ASCII.GetBytes(answer(Encoding.ASCII.GetString(command.ToArray())) & vbCrLf)
                stream.Write(reply, 0, reply.Length)
                command.Clear()
            ElseIf b <> 10 Then
                command.Add(CByte(b))
            End If
            b = stream.ReadByte()
        Loop
    End Sub

    Private Function answer(ByVal command As String) As String
        Dim parts() As String = command.Split(" "c)
        Dim first, count As Integer
        If parts.Length < 3 OrElse parts(0) <> "WRS" OrElse Not parts(1).StartsWith("DM") OrElse Not parts(1).EndsWith(".H") _
            OrElse Not Integer.TryParse(parts(1).Substring(2, parts(1).Length - 4), first) _
            OrElse Not Integer.TryParse(parts(2), count) OrElse parts.Length <> 3 + count Then
            Return "E1"
        End If
        Dim bytes As New List(Of Byte)
        For i As Integer = 0 To count - 1
            Dim word As Integer
            If Not Integer.TryParse(parts(3 + i), Globalization.NumberStyles.AllowHexSpecifier, Nothing, word) OrElse word > &HFFFF Then Return "E1"
            dm(first + i) = word
            bytes.Add(CByte(word >> 8))
            bytes.Add(CByte(word And &HFF))
        Next
        Dim text As String = Encoding.GetEncoding(932).GetString(bytes.ToArray()).TrimEnd(Chr(0))
        Console.WriteLine("DM" & first & " " & text.Replace(vbCr, "<CR>").Replace(vbLf, "<LF>").Replace(vbTab, "<TAB>"))
        Return "OK"
    End Function

End Module
