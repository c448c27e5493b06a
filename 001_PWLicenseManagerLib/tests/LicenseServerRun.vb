Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the licence server stand-in on a free loopback port with a given version list, and keeps what it prints.
''' </summary>
Public Class LicenseServerRun
    Implements IDisposable

    Public ReadOnly Address As String
    Public ReadOnly Port As Integer
    Private ReadOnly m_Process As Process
    Private ReadOnly m_Output As New Text.StringBuilder()

    Public Sub New(ByVal sVersionList As String)
        Port = FreePort()
        Address = "127.0.0.1:" & Port
        Dim sFile As String = Path.GetTempFileName()
        File.WriteAllText(sFile, sVersionList)

        ' The list file is quoted as the second argument in case the temp path holds spaces.
        Dim info As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServer.exe"), Port & " """ & sFile & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        m_Process = Process.Start(info)
        ' Lines arrive on another thread, hence the lock; the handler is attached before
        ' BeginOutputReadLine starts reading.
        AddHandler m_Process.OutputDataReceived, Sub(s, e)
                                                     SyncLock m_Output
                                                         m_Output.AppendLine(e.Data)
                                                     End SyncLock
                                                 End Sub
        m_Process.BeginOutputReadLine()

        ' Up to 100 tries of 100 ms, about ten seconds, for the port to accept; then it goes on
        ' without error.
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Output As String
        Get
            Threading.Thread.Sleep(200)
            SyncLock m_Output
                Return m_Output.ToString()
            End SyncLock
        End Get
    End Property

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port, read back from the bound endpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim iPort As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return iPort
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Process.Kill()
        m_Process.WaitForExit()
    End Sub
End Class
