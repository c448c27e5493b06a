' Stand-in for the licence server: listens on 127.0.0.1, refuses every licence request and serves the version list.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module LicenseServer
    ''' <summary>
    ''' Arguments: [port] [version list file]. Without them the port comes from App.config and the list is version.txt beside the program.
    ''' GET /version.txt returns the list; GET /license?action=activate|return|check&amp;product=... answers "Key=Value" lines with Result=Refused.
    ''' A request with an absolute address (this program used as the proxy) is answered the same way, whatever host it names.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim iPort As Integer = CInt(If(args.Length > 0, args(0), ConfigurationManager.AppSettings("Port")))
        Dim sVersionFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "version.txt"))

        Dim listener As New TcpListener(IPAddress.Loopback, iPort)
        listener.Start()
        Console.WriteLine("Licence server stand-in on 127.0.0.1:" & iPort)

        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream(), sVersionFile)
                Catch ex As Exception
                    Console.WriteLine("Request failed: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Answer(ByVal stream As NetworkStream, ByVal sVersionFile As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim sRequestLine As String = reader.ReadLine()
        If String.IsNullOrEmpty(sRequestLine) Then Exit Sub
        Do While reader.ReadLine() <> ""
        Loop

        ' "GET <target> HTTP/1.1": the target is a path, or an absolute address when sent to a proxy.
        Dim sTarget As String = sRequestLine.Split(" "c)(1)
        Dim url As New Uri(New Uri("http://127.0.0.1/"), sTarget)
        Dim sStatus As String = "200 OK"
        Dim sBody As String = ""

        If url.AbsolutePath = "/version.txt" Then
            sBody = File.ReadAllText(sVersionFile)
        ElseIf url.AbsolutePath = "/license" Then
            Dim sProduct As String = ""
            For Each sPair As String In url.Query.TrimStart("?"c).Split("&"c)
                If sPair.StartsWith("product=") Then sProduct = Uri.UnescapeDataString(sPair.Substring(8))
            Next
            sBody = "Result=Refused" & vbCrLf & "Reason=Für " & sProduct & " gibt es keine Lizenz" & vbCrLf & "InUse=0" & vbCrLf & "Overall=0" & vbCrLf
        Else
            sStatus = "404 Not Found"
        End If
        Console.WriteLine(sRequestLine & If(sTarget.StartsWith("http://"), " (as proxy)", "") & " -> " & sStatus)

        Dim body As Byte() = Encoding.UTF8.GetBytes(sBody)
        Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & sStatus & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & _
                                                     "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Module
