' Stand-in for the maker's update page: serves the page file named on the command line, on 127.0.0.1, for any path.
' The program reaches it through http_proxy=http://127.0.0.1:PORT.  Usage: mono UpdateServer.exe PORT PAGE
Public Module Program
    Sub Main(ByVal args As String())
        Serve(New TcpListener(IPAddress.Loopback, Integer.Parse(args(0))), args(1))
    End Sub

    Public Sub Serve(ByVal listener As TcpListener, ByVal strPage As String)
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New IO.StreamReader(stream)
                Do While reader.ReadLine() <> ""     'リクエスト行とヘッダーを読み飛ばす
                Loop
                Dim body As Byte() = IO.File.ReadAllBytes(strPage)
                Dim head As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" + vbCrLf + "Content-Type: text/html; charset=utf-8" + vbCrLf +
                                                                  "Content-Length: " + body.Length.ToString + vbCrLf + "Connection: close" + vbCrLf + vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub
End Module
