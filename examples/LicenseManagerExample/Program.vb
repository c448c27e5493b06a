' Example: the licence manager library against the licence server stand-in on 127.0.0.1.
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports PWLicenseManager_Lib
Imports PWLicenseManager_Lib.PWLicenseManager3

Module Program
    Const PRODUCT As String = "PWSimExtender_2024"

    Sub Main(ByVal args As String())
        Dim sPort As String = If(args.Length > 0, args(0), "8790")
        Dim sServer As String = "127.0.0.1:" & sPort

        Dim server As Process = Process.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServer.exe"), sPort)
        Try
            ' Up to 50 tries of 100 ms; if the port never opens, the calls below fail with their
            ' reasons.
            WaitForPort(CInt(sPort))

            ' The dialog reads the server address from this setting.
            Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\PWLicenseManager\LicenseAdmin")
            key.SetValue("ServerIP", sServer)

            Dim lm As New PWLicenseManager3()
            lm.AccessPass2 = License_Tormebex.liLicenseKey

            lm.LicenseActivateSilent(sServer, PRODUCT, 90, "example", True, 5000, "2.0")
            Console.WriteLine("silent activation: valid=" & lm.LicenseIsValid & ", reason: " & lm.ReasonForFail)

            key.SetValue("ProxyServerHost", "127.0.0.1")
            key.SetValue("ProxyServerPort", sPort)
            ' Loopback addresses never go through a proxy: this name is reached through the proxy (the stand-in) alone.
            lm.InitWithAuthProxy(False, PRODUCT, "licence-server.invalid", 90, "", "", "example", True)
            Console.WriteLine("activation through the stored proxy " & lm.DefaultProxyHost & ":" & lm.DefaultProxyPort & ": valid=" & lm.LicenseIsValid & ", reason: " & lm.ReasonForFail)

            ' The return is refused too, and no licence was activated, so the local check below
            ' gives False.
            Console.WriteLine("return: successful=" & lm.LicenseReturnSilent(sServer, PRODUCT, "example", True, 5000) & ", reason: " & lm.ReasonForFail)

            Console.WriteLine("local licence exists and is valid: " & lm.CheckLocalLicenseExistsAndValid(PRODUCT))

            For Each sVersion As String In {"2.0", "2.1"}
                Dim sLong As String = "", sShort As String = "", sError As String = ""
                Dim bNewer As Boolean = LicenseControl.CheckForNewVersion(sServer, PRODUCT, sVersion, sLong, sShort, sError)
                ' The short text is put on one line and any error text follows it.
                Console.WriteLine("version " & sVersion & ": newer=" & bNewer & ", " & sShort.Replace(vbCrLf, " ") & sError)
            Next

            Console.WriteLine("expires='" & lm.LicenseExpiresDate & "', serial='" & lm.SolidWorksSerial & "', in use=" & lm.LicensesInUse & _
                              ", overall=" & lm.LicensesOverall & ", error text: " & lm.ErrorText)

            ' Its last argument sets the dialog's bForceActivation.
            lm.LicenseActivateForm(sServer, PRODUCT, 90, "example", True, 5000, "2.0", "", True)
            Console.WriteLine("dialog closed; local licence valid: " & lm.CheckLocalLicenseExistsAndValid(PRODUCT))
        Finally
            server.Kill()
        End Try
    End Sub

    Private Sub WaitForPort(ByVal iPort As Integer)
        For i As Integer = 1 To 50
            Try
                Using client As New TcpClient("127.0.0.1", iPort)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub
End Module
