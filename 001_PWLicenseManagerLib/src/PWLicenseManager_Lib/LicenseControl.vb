Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports LocalizedResources

Namespace PWLicenseManager_Lib
''' <summary>
''' Form control that wraps one PWLicenseManager3 instance. Init, or the constructor with arguments,
''' stores the settings and reads machine data; Initialize must run after it to load the server
''' address and proxy settings and to set the status display. The buttons then activate or return
''' the license through the same manager. LicenseControl_Load reads m_ServerIP, so its version check
''' uses whatever Initialize has set by the time the control loads.
''' </summary>
Public Class LicenseControl

    ''' <summary>
    ''' Used only by the two default buttons; Initialize falls back to the SERVER_IP passed to Init,
    ''' not to these constants.
    ''' </summary>
    Public Const DEFAULT_SERVER_IP As String = "203.0.113.10"
    Public Const DEFAULT_SERVER_DNS As String = "lic.vendor.example"

    ''' <summary>
    ''' SERVER_IP through _iRequestTimeoutInMS hold Init's arguments unchanged. SERVER_IP is only
    ''' the fallback address, while m_ServerIP is what is sent to the license manager and the
    ''' version check.
    ''' </summary>
    Dim SERVER_IP As String
    Dim PRODUCT As String
    Dim VERSION As String
    Dim _NumOfDays As Integer
    Dim _info As String
    Dim _bEnglishErrors As Boolean
    Dim _iRequestTimeoutInMS As Integer

    ''' <summary>
    ''' Initialize compares this against an expected constant and does nothing unless it matches, so
    ''' Init must run first.
    ''' </summary>
    Dim m_sAccessPass As String = ""
    Dim m_sApplicationVersion As String = ""

    ''' <summary>
    ''' Set from the registry in Initialize and overwritten by the save and default buttons. Every
    ''' activation, return and version check reads it at call time.
    ''' </summary>
    Dim m_ServerIP As String
    ''' <summary>
    ''' Despite the name, CheckRegistry_SWVersionCheck sets this to 1 only when both helper
    ''' executables exist at the registered path, and to 0 otherwise. Combined with
    ''' m_bSWVersionCheck, it enables the device-registration branch in Initialize and the restart
    ''' note after activation.
    ''' </summary>
    Dim m_iNumOfDaysBetweenCheckForUpadates As Integer = 0


    ''' <summary>
    ''' True when the HKCU SolidWorksVersionCheck key has a default value.
    ''' </summary>
    Dim m_bSWVersionCheck As Boolean = False
    ''' <summary>
    ''' NODE value from HKLM; it is appended to the restart note after an activation.
    ''' </summary>
    Dim m_sSWNode As String = ""
    ''' <summary>
    ''' Trimmed output of the helper run with "mac". GetHardwareNameByMacAddress takes its first
    ''' space-separated token as the device name.
    ''' </summary>
    Dim m_sMacAdd As String = ""

    ''' <summary>
    ''' One manager is shared by every handler. LicenseIsValid, LicenseReturnSuccessful,
    ''' ReasonForFail and the license counts are read right after an Init or InitWithAuthProxy call,
    ''' so they describe the most recent request.
    ''' </summary>
    Friend _licenseManager As New PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3

    ''' <summary>
    ''' Designer constructor; the host must call Init before Initialize, otherwise PRODUCT and the
    ''' access pass are unset.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Forwards every argument to Init. By default the request timeout is 15000 ms and no help file
    ''' is used.
    ''' </summary>
    Public Sub New(ByVal sInAccessPass As String, ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, Optional ByVal IN_bEnglishErrors As Boolean = False, Optional ByVal IN_iTimeout As Integer = 15000, Optional ByVal IN_sVersion As String = "", Optional ByVal IN_sHelpPath As String = "")
        InitializeComponent()
        Init(sInAccessPass, IN_sServerIP, IN_sProduct, IN_iNumOfDaysForUpdateCheck, IN_sInfo, IN_bEnglishErrors, IN_iTimeout, IN_sVersion, IN_sHelpPath)
    End Sub

    ''' <summary>
    ''' Stores the arguments, chooses the UI culture, reads the registry flags and runs the
    ''' system-info helper. It does not contact the license server; only Initialize and the buttons
    ''' do that.
    ''' </summary>
    Public Sub Init(ByVal sInAccessPass As String, ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, Optional ByVal IN_bEnglishErrors As Boolean = False, Optional ByVal IN_iTimeout As Integer = 15000, Optional ByVal IN_sVersion As String = "", Optional ByVal IN_sHelpPath As String = "")
        m_sAccessPass = sInAccessPass

        SERVER_IP = IN_sServerIP
        PRODUCT = IN_sProduct
        _NumOfDays = IN_iNumOfDaysForUpdateCheck
        _info = IN_sInfo
        _bEnglishErrors = IN_bEnglishErrors
        _iRequestTimeoutInMS = IN_iTimeout

        VERSION = IN_sVersion

        ' English errors force "en-US". Otherwise the invariant culture is set, so LocalizedText
        ' resolves from its neutral resources.
        If IN_bEnglishErrors Then
            My.Application.ChangeUICulture("en-US")
        Else
            My.Application.ChangeUICulture("")
        End If

        ' The help icon appears only when the file exists. If it does not, m_sHelpPath stays empty
        ' and clicking the icon does nothing.
        If File.Exists(IN_sHelpPath) Then
            m_sHelpPath = IN_sHelpPath
            pictureBoxHelp.Visible = True
        End If

        ' Both fields are passed ByRef so the Shared function can fill them. It resets them first,
        ' so a failed registry read leaves 0 and "".
        m_bSWVersionCheck = CheckRegistry_SWVersionCheck(m_iNumOfDaysBetweenCheckForUpadates, m_sSWNode)

        ' GetSysInfo runs this path as an executable three times, with the arguments mac,
        ' baseboard and cpu.
        Dim AppDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\\xml2ini-3.0"

        ' The baseboard and CPU serials are collected, but only the MAC output is kept beyond this
        ' method.
        Dim BaseBoardSerial As String = ""
        Dim CPUSerial As String = ""

        GetSysInfo(AppDir, m_sMacAdd, BaseBoardSerial, CPUSerial)

        MACAdrTextBox1.Text = m_sMacAdd
    End Sub


    ''' <summary>
    ''' Win32 PeekMessage, used by ClearBuffer to pull pending messages from this thread's queue.
    ''' </summary>
    Private Declare Auto Function PeekMessage Lib "user32.dll" (ByRef lpMsg As NativeMessage, ByVal hwnd As IntPtr, ByVal MsgFilterMin As UInteger, ByVal MsgFilterMax As UInteger, ByVal wRemoveMsg As UInteger) As Boolean

    ''' <summary>
    ''' Mirrors the Win32 MSG layout that PeekMessage fills. Field order and types must stay as they
    ''' are for marshalling to work.
    ''' </summary>
    Private Structure NativeMessage
        Dim Hwnd As IntPtr
        Dim Message As UInteger
        Dim WParam As IntPtr
        Dim LParam As IntPtr
        Dim Time As UInteger
        Dim Point As System.Drawing.Point
    End Structure
    ''' <summary>
    ''' The click handlers block the UI thread with network calls and 3-second sleeps. This loop
    ''' calls PeekMessage until it reports no further message in the filtered range, so input queued
    ''' during the wait is dropped instead of being handled afterwards.
    ''' </summary>
    Private Sub ClearBuffer()
        Dim myMessage As NativeMessage
        Try
            Do
                'loop until buffer is clear 
            Loop While (PeekMessage(myMessage, System.IntPtr.Zero, 512, 525, 1))
        Catch ex As Exception
            ' A failure is only logged; the handler that called this continues.
            _licenseManager.WriteToStatusLog(1, "Exception while deleting keyboard buffer", ex.Message, System.Environment.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the access pass does not match, when the server address cannot be read
    ''' from the registry, or when any exception occurs. Otherwise it returns True even if no valid
    ''' license exists, so the result says whether setup ran, not the license state. When
    ''' bForceActivation is False, it only checks the local license and does not contact the server.
    ''' </summary>
    Function Initialize(ByVal bForceActivation As Boolean) As Boolean
        Try
            ' A mismatch returns before any control is filled.
            If m_sAccessPass <> "ACCESS_PASS_PLACEHOLDER" Then
                Return False
            Else
                _licenseManager.AccessPass = m_sAccessPass
                _licenseManager.AccessPass2 = m_sAccessPass

                Dim Key2 As RegistryKey
                ' Opens HKCU\Software writable and creates PWLicenseManager\LicenseAdmin if it is
                ' missing. The proxy helpers and the save button use this same key.
                Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)

                Try
                    ' A stored address takes precedence over Init's SERVER_IP. On first run the
                    ' fallback is written back, so later runs read it from the registry until the
                    ' save button changes it.
                    m_ServerIP = Key2.GetValue("ServerIP", "")

                    If m_ServerIP = "" Then
                        m_ServerIP = SERVER_IP
                        Key2.SetValue("ServerIP", SERVER_IP)
                    End If
                    ServerIPTextBox1.Text = m_ServerIP
                Catch ex As Exception
                    Try
                        m_ServerIP = SERVER_IP
                        ServerIPTextBox1.Text = m_ServerIP
                        EventLog.WriteEntry("Licensing error", "Exception in Initialize: " & ex.ToString, EventLogEntryType.Error)
                    Catch
                    End Try
                    Return False
                End Try

                Dim Proxyhost As String = ""
                Dim ProxyPort As String = ""

                ' Fills the boxes with the system proxy, if one is configured. Stored proxy
                ' details below replace these values.
                GetProxyInfos(ProxyPort, Proxyhost)

                ProxyHostTextBox1.Text = Proxyhost
                ProxyPortTextBox1.Text = ProxyPort

                ' Timeout and access pass must be set on the manager before its Init or
                ' InitWithAuthProxy runs.
                _licenseManager.RequestTimeoutInMS = _iRequestTimeoutInMS
                _licenseManager.AccessPass = m_sAccessPass

                ' With stored proxy details, the control switches to proxy mode and loads host,
                ' port and the decrypted credentials from LicenseAdmin.
                If _licenseManager.ProxyDetailsStored = True Then
                    ProxyEnabled()

                    'hard coded IP and Port got overwritten at Init) because registry IP and Port were empty)
                    ProxyHostTextBox1.Text = Key2.GetValue("ProxyServerHost", "")
                    ProxyPortTextBox1.Text = Key2.GetValue("ProxyServerPort", "")
                    Key2.Close()

                    UsernameTextBox1.Text = HolGespeicherteAnmeldedatenAusRegKey_Username()
                    ' bFakePW False returns the real decrypted password, so the box holds usable
                    ' text for the next activation.
                    PasswordTextBox1.Text = HolGespeicherteAnmeldedatenAusRegKey_Password(False)

                    ' Only a forced activation contacts the server. This branch sends the stored
                    ' proxy credentials along.
                    If bForceActivation Then
                        _licenseManager.InitWithAuthProxy(False, PRODUCT, m_ServerIP, _NumOfDays, HolGespeicherteAnmeldedatenAusRegKey_Username(), HolGespeicherteAnmeldedatenAusRegKey_Password(False), _info, _bEnglishErrors, ProxyHostTextBox1.Text, ProxyPortTextBox1.Text)
                    End If

                    ' Reads only the locally stored license for PRODUCT, whether or not a server
                    ' request was made just before.
                    If _licenseManager.CheckLocalLicenseExistsAndValid(PRODUCT) = True Then
                        StatusLabel1.Text = LocalizedText.ActivatedWithProxy
                        StatusLabel1.ForeColor = System.Drawing.Color.Green
                        ActivateLicButton1.Enabled = False
                        ReturnLicButton1.Enabled = True
                    Else
                        ' Shows the hint panel only for the specific failure text that
                        ' ZeigeLicenseHinweis checks for.
                        ZeigeLicenseHinweis(_licenseManager.ReasonForFail)
                        StatusLabel1.Text = LocalizedText.NotActivated
                        StatusLabel1.ForeColor = System.Drawing.Color.Red
                        ActivateLicButton1.Enabled = True
                        ReturnLicButton1.Enabled = False
                    End If
                Else
                    If bForceActivation Then
                        ' Here the days value is _NumOfDays; the proxy activation in the button
                        ' handlers passes -1 instead.
                        _licenseManager.Init(False, PRODUCT, m_ServerIP, _NumOfDays, _info, _bEnglishErrors)
                    End If

                    If _licenseManager.CheckLocalLicenseExistsAndValid(PRODUCT) = True Then
                        StatusLabel1.Text = LocalizedText.ActivatedWithProxy
                        StatusLabel1.ForeColor = System.Drawing.Color.Green
                        ActivateLicButton1.Enabled = False
                        ReturnLicButton1.Enabled = True
                    Else
                        ZeigeLicenseHinweis(_licenseManager.ReasonForFail)
                        StatusLabel1.Text = LocalizedText.NotActivated
                        StatusLabel1.ForeColor = System.Drawing.Color.Red
                        ActivateLicButton1.Enabled = True
                        ReturnLicButton1.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Licensing error", "Exception in Initialize (license state): " & ex.ToString, EventLogEntryType.Error)
            Catch
            End Try
            Return False
        End Try


        ' Displays PRODUCT up to its last underscore, so "Alpha_Beta_3" shows "Alpha_Beta".
        ' Without an underscore, a fixed name is shown.
        Dim iPos As Integer = PRODUCT.LastIndexOf("_")

        If iPos > -1 Then
            ProductNameLabel1.Text = PRODUCT.Substring(0, iPos)
        Else
            ProductNameLabel1.Text = "SolidNesting"
        End If

        VersionLabel1.Text = VERSION

        ' Empty serials and serials starting with "SWX" pass through the formatter unchanged in
        ' content. All other serials get a hyphen after every fourth character.
        SWXSerialTextBox.Text = SolidWorksSerialHyphenFormat(_licenseManager.SolidWorksSerial)

        ' Or evaluates both sides; the branch runs for an empty serial or an "SWX" device name,
        ' and only when both version-check conditions hold.
        If SWXSerialTextBox.Text = String.Empty Or SWXSerialTextBox.Text.StartsWith("SWX") Then
            If m_bSWVersionCheck And m_iNumOfDaysBetweenCheckForUpadates = 1 Then
                Label1.Text = LocalizedText.LogsikEvaluation

                ' Only an empty serial gets a proposed device name, "SWX" plus the first MAC
                ' token. The register button is then shown for it.
                If SWXSerialTextBox.Text = String.Empty Then
                    Dim sHardwareName As String = GetHardwareNameByMacAddress(m_sMacAdd)
                    If Not String.IsNullOrEmpty(sHardwareName) Then
                        Dim strGeraetename = "SWX" & sHardwareName
                        SWXSerialTextBox.Text = strGeraetename
                        btn_Register.Visible = True
                        btn_Register.BringToFront()
                    End If
                End If

            End If
        End If

        Refresh()

        Return True
    End Function

    ''' <summary>
    ''' Opens the existing HKCU\Software\IxriZo key writable. OpenSubKey does not create it, so a
    ''' missing key makes SetValue throw; that failure, like any other, returns False.
    ''' </summary>
    Private Shared Function SaveHardwareNameToRegistry(ByVal hardwareName As String) As Boolean
        Try
            Dim keyHWID As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\IxriZo", True)
            keyHWID.SetValue("HWName", hardwareName)
            keyHWID.Close()
        Catch
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the text before the first space, trimmed. For example, "00-11-22-33-44-55 eth0"
    ''' yields "00-11-22-33-44-55". Empty or Nothing input yields an empty string.
    ''' </summary>
    Private Shared Function GetHardwareNameByMacAddress(ByVal macAdr As String) As String
        If String.IsNullOrEmpty(macAdr) Then
            Return String.Empty
        End If

        Dim s = macAdr.Split(" ")
        If s.Length > 0 Then
            Return s(0).Trim()
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Groups the serial in fours without a trailing hyphen. For example, "ABCDEFGHIJKL" becomes
    ''' "ABCD-EFGH-IJKL", "ABCDEFGHIJ" becomes "ABCD-EFGH-IJ" and "ABCDEFGH" becomes "ABCD-EFGH".
    ''' </summary>
    Private Function SolidWorksSerialHyphenFormat(SolidWorksSerial As String) As String

        Dim lenSolidWorksSerial As Integer = SolidWorksSerial.Length
        Dim HyphenFormat As String

        If SolidWorksSerial.StartsWith("SWX") Then
            HyphenFormat = SolidWorksSerial
        Else
            HyphenFormat = String.Empty
            For i = 0 To lenSolidWorksSerial - 1
                ' True at indexes 3, 7, 11 and so on, i.e. after each fourth character. The index
                ' test on the next line suppresses a hyphen after the final one.
                Dim dasetz As Boolean = (i + 1) Mod 4 = 0
                HyphenFormat = HyphenFormat + SolidWorksSerial.Chars(i)
                If (dasetz And i < lenSolidWorksSerial - 1) Then HyphenFormat = HyphenFormat + "-"
            Next
        End If

        Return HyphenFormat

    End Function

    ''' <summary>
    ''' Asks the system default proxy which proxy it would use for a fixed probe URI. GetProxy
    ''' returns the URI itself when the request would bypass any proxy, so an unchanged host means
    ''' no proxy and both outputs become empty. Any exception also yields empty strings.
    ''' </summary>
    Private Sub GetProxyInfos(ByRef ProxyPort As String, ByRef Proxyhost As String)
        Try
            Dim uriNull As New Uri("http://www.google.com")
            Dim uriProx As Uri

            uriProx = WebRequest.DefaultWebProxy.GetProxy(uriNull)

            If uriProx.Host = "www.google.com" Then
                Proxyhost = ""
                ProxyPort = ""
            Else
                Proxyhost = uriProx.Host
                ProxyPort = uriProx.Port.ToString()
            End If

        Catch ex As Exception
            ProxyPort = ""
            Proxyhost = ""
        End Try
    End Sub

    ''' <summary>
    ''' Reads ProxyServerUsername from LicenseAdmin and decrypts it with the same key string that
    ''' WirkeProxyInRegistry2 uses to write it. Both an empty value and any failure, including a
    ''' missing key, return an empty string; failures are also written to the event log.
    ''' </summary>
    Private Function HolGespeicherteAnmeldedatenAusRegKey_Username() As String
        Dim EncryptString As String = ""

        Try
            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).OpenSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)

            EncryptString = Key2.GetValue("ProxyServerUsername", "")
            Key2.Close()

            'If anmeldedaten existieren
            If EncryptString = "" Then
                Return ""
            Else
                EncryptString = DecryptString(EncryptString, "KEY_PLACEHOLDER")
                Return EncryptString
            End If
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Licensing error", "Exception in HolGespeicherteAnmeldeDatenAusRegKey: " & ex.ToString, EventLogEntryType.Error)
            Catch
            End Try
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Same as the username reader, but for ProxyServerPassword, with an explicit check for a
    ''' missing LicenseAdmin key. With bFakePW True it returns one "x" per character, so "abc"
    ''' becomes "xxx"; only the length is revealed.
    ''' </summary>
    Private Function HolGespeicherteAnmeldedatenAusRegKey_Password(Optional ByVal bFakePW As Boolean = False) As String
        'meine passwortverschlüsselung
        Dim EncryptString As String

        Try
            Dim keyXL As RegistryKey
            keyXL = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).OpenSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)
            If keyXL Is Nothing Then
                Return ""
            End If

            EncryptString = keyXL.GetValue("ProxyServerPassword", "")
            keyXL.Close()

            'If anmeldedaten existieren
            If EncryptString = "" Then
                Return ""
            Else
                EncryptString = DecryptString(EncryptString, "KEY_PLACEHOLDER")
            End If
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Licensing error", "Exception in HolGespeicherteAnmeldeDatenAusRegKey: " & ex.ToString, EventLogEntryType.Error)
            Catch

            End Try
            Return ""
        End Try

        'aktuelles Passwort ausgeben
        If bFakePW = True Then
            Dim s As String = ""
            For i = 1 To EncryptString.Length
                s = s & "x"
            Next
            Return s
        Else
            Return EncryptString
        End If

    End Function

    ''' <summary>
    ''' Encrypts the value and stores it as ProxyServerPassword. The key string must match the one
    ''' in the readers, otherwise later decryption fails and the reader returns an empty string.
    ''' </summary>
    Private Sub WirkeProxyInRegistry(ByVal NewPWString As String)
        Try
            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)
            Key2.SetValue("ProxyServerPassword", EncryptString(NewPWString, "KEY_PLACEHOLDER"))
            Key2.Close()
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Licensing error", "Exception in WirkeProxyInRegistry: " & ex.ToString, EventLogEntryType.Error)
            Catch

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Despite the parameter name, this stores the value as ProxyServerUsername; ProxyServerTrag
    ''' passes the username here.
    ''' </summary>
    Private Sub WirkeProxyInRegistry2(ByVal NewPWString As String)
        Try
            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)

            Key2.SetValue("ProxyServerUsername", EncryptString(NewPWString, "KEY_PLACEHOLDER"))
            Key2.Close()
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Licensing error", "Exception in WirkeProxyInRegistry: " & ex.ToString, EventLogEntryType.Error)
            Catch

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Derives a 32-byte key from the key string with Rfc2898DeriveBytes, using Vectordata as salt
    ''' and 2 iterations, then encrypts in CBC mode with Keydata as the IV and returns Base64. The
    ''' names are swapped against their use: Keydata is the IV, and it must be 16 bytes to match
    ''' Rijndael's default 128-bit block. DecryptString repeats every one of these settings, so any
    ''' change must be made in both methods.
    ''' </summary>
    Private Function EncryptString(toEncrypt As String, key As String) As String
        'setup 
        Dim rm As New RijndaelManaged
        Dim Keydata As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_PLACEHOLDER16")
        Dim Vectordata As Byte() = System.Text.Encoding.ASCII.GetBytes("SALT_PLACEHOLDER")

        Dim ToEncryptData As Byte() = System.Text.Encoding.UTF8.GetBytes(toEncrypt)  'get data as a bytearray

        'use a combination and salt/iterations to get a key
        'required becuase this byte array must be 32 bytes

        Dim derivedKey As Byte() = New Rfc2898DeriveBytes(key, Vectordata, 2).GetBytes(32)
        rm.Mode = CipherMode.CBC

        Dim crypted As Byte() = Nothing
        Using cip As ICryptoTransform = rm.CreateEncryptor(derivedKey, Keydata)
            Using ms As New MemoryStream
                Using cs As New CryptoStream(ms, cip, CryptoStreamMode.Write)
                    cs.Write(ToEncryptData, 0, ToEncryptData.Length)
                    ' FlushFinalBlock writes the padded last block and must come before ToArray.
                    ' For example, 5 plaintext bytes become 16 cipher bytes (24 Base64
                    ' characters), while exactly 16 bytes gain a full padding block and become 32
                    ' bytes (44 characters).
                    cs.FlushFinalBlock()
                    crypted = ms.ToArray
                    ms.Close()
                    cs.Close()
                End Using
            End Using
        End Using

        rm.Clear()

        Return Convert.ToBase64String(crypted)
    End Function

    ''' <summary>
    ''' Reverses EncryptString with the same salt, iteration count, key length, IV and mode. Invalid
    ''' Base64 or a wrong key throws here; both registry readers catch that and return an empty
    ''' string.
    ''' </summary>
    Private Function DecryptString(toDecrypt As String, key As String) As String

        Dim rm As New RijndaelManaged
        Dim Keydata As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_PLACEHOLDER16")
        Dim Vectordata As Byte() = System.Text.Encoding.ASCII.GetBytes("SALT_PLACEHOLDER")

        Dim DecodedData As Byte() = Convert.FromBase64String(toDecrypt)

        Dim derivedKey As Byte() = New Rfc2898DeriveBytes(key, Vectordata, 2).GetBytes(32)

        Dim numbytes As Integer = 0
        ' VB sizes the array as upper bound plus one, so it is one byte longer than the
        ' ciphertext. Padding makes the plaintext shorter still, and numbytes marks how much was
        ' filled.
        Dim resArray(DecodedData.Length) As Byte

        rm.Mode = CipherMode.CBC
        Using cip As ICryptoTransform = rm.CreateDecryptor(derivedKey, Keydata)
            Using ms As New MemoryStream(DecodedData)
                Using cs As New CryptoStream(ms, cip, CryptoStreamMode.Read)
                    numbytes = cs.Read(resArray, 0, resArray.Length)
                    ms.Close()
                    cs.Close()
                End Using
            End Using
        End Using

        rm.Clear()

        Return System.Text.Encoding.UTF8.GetString(resArray, 0, numbytes)
    End Function

    ''' <summary>
    ''' Both buttons are disabled during the request. In proxy mode, host and port are required, and
    ''' username and password must both be filled or both be empty. Each rejection shows a message
    ''' for 3 seconds, re-enables Activate and drains queued input. A successful proxy activation
    ''' stores the proxy data; a successful direct activation clears it.
    ''' </summary>
    Private Sub ActivateLicButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateLicButton1.Click

        '----------------------------------------------------------
        'start license activation
        '----------------------------------------------------------

        ActivateLicButton1.Enabled = False
        ReturnLicButton1.Enabled = False

        If UseProxyCheckBox1.Checked = True Then
            _licenseManager.WriteToStatusLog(0, "Starting license activation with proxy for " & PRODUCT, "", "")

            '----------------------------------------------------------
            'get values
            'default values if not set before (so no proxy is used)
            '----------------------------------------------------------

            If ProxyHostTextBox1.Text <> "" And ProxyPortTextBox1.Text <> "" Then
                Dim DatenEingetragenOK As Boolean = False

                'Anmeldedaten für Proxy müssen angegeben werden
                If UsernameTextBox1.Text <> "" Or PasswordTextBox1.Text <> "" Then
                    If UsernameTextBox1.Text <> "" And PasswordTextBox1.Text = "" Then
                        ReportLabel1.Text = LocalizedText.EnterPass
                        Refresh()
                        ' Refresh paints the message before Sleep blocks the UI thread, which
                        ' could not repaint during the pause otherwise.
                        System.Threading.Thread.Sleep(3000)
                        ActivateLicButton1.Enabled = True
                        ReturnLicButton1.Enabled = False

                        ClearBuffer()

                        Exit Sub
                    ElseIf UsernameTextBox1.Text = "" And PasswordTextBox1.Text <> "" Then
                        ReportLabel1.Text = LocalizedText.EnterUsername
                        Refresh()
                        System.Threading.Thread.Sleep(3000)
                        ActivateLicButton1.Enabled = True
                        ReturnLicButton1.Enabled = False

                        ClearBuffer()

                        Exit Sub
                    Else
                        DatenEingetragenOK = True
                    End If
                Else
                    DatenEingetragenOK = True
                End If

                If DatenEingetragenOK Then
                    ReportLabel1.Text = LocalizedText.PleaseWaitLicenseActivation
                    Refresh()

                    Dim olU As String = UsernameTextBox1.Text
                    Dim olP As String = PasswordTextBox1.Text
                    Dim olPH As String = ProxyHostTextBox1.Text
                    Dim olPP As String = ProxyPortTextBox1.Text

                    ' Proxy activation passes -1 as the days value, while direct activation passes
                    ' _NumOfDays.
                    _licenseManager.InitWithAuthProxy(False, PRODUCT, m_ServerIP, -1, olU, olP, _info, _bEnglishErrors, olPH, olPP)

                    If _licenseManager.LicenseIsValid Then
                        _licenseManager.WriteToStatusLog(2, "License activation with proxy successful!", "", "")
                        ' The proxy settings are persisted only after a valid activation, so
                        ' rejected host or credential values are not saved.
                        ProxyServerTrag(olU, olP, olPH, olPP)
                    End If
                End If
            Else
                ReportLabel1.Text = LocalizedText.EnterProxyIPAndPort
                Refresh()
                System.Threading.Thread.Sleep(3000)
                ActivateLicButton1.Enabled = True
                ReturnLicButton1.Enabled = False

                ClearBuffer()
                Exit Sub
            End If
        Else
            '----------------------------------------------------------
            'start license activation
            '----------------------------------------------------------

            _licenseManager.WriteToStatusLog(0, "Starting license activation without proxy for " & PRODUCT, "", "")
            ReportLabel1.Text = LocalizedText.PleaseWaitLicenseActivation
            Refresh()

            _licenseManager.Init(False, PRODUCT, m_ServerIP, _NumOfDays, _info, _bEnglishErrors)

            If _licenseManager.LicenseIsValid Then
                _licenseManager.WriteToStatusLog(2, "License activation with proxy successful!", "", "")
                ' A successful direct activation empties the stored proxy values, so the readers
                ' later find no proxy details.
                ProxyReset()
            End If

        End If


        '----------------------------------------------------------
        'show results
        '----------------------------------------------------------

        If _licenseManager.LicensesOverall <> "" And _licenseManager.LicensesInUse <> "" Then
            TotalLicsLabel1.Visible = True
            InUseLicsLabel1.Visible = True
            LayoutInUseLicsLabel1.Visible = True
            LayoutTotalLicsLabel11.Visible = True

            TotalLicsLabel1.Text = _licenseManager.LicensesOverall
            InUseLicsLabel1.Text = _licenseManager.LicensesInUse

            Refresh()
        End If

        '----------------------------------------------------------
        'objekt für lizenzerstellung inklusive statusmeldungen
        '----------------------------------------------------------

        If _licenseManager.LicenseIsValid Then
            ReportLabel1.Text = LocalizedText.LicenseActSuccessful
            Refresh()

            ActivateLicButton1.Enabled = False
            ReturnLicButton1.Enabled = True

            ' Blue marks a license obtained with stored proxy details, green one obtained without.
            If _licenseManager.ProxyDetailsStored Then
                StatusLabel1.Text = LocalizedText.ActivatedWithProxy
                StatusLabel1.ForeColor = System.Drawing.Color.Blue
            Else
                StatusLabel1.Text = LocalizedText.ActivatedWithOutProxy
                StatusLabel1.ForeColor = System.Drawing.Color.Green

            End If
            Refresh()

        Else
            '----------------------------------------------------------
            'license activation failed
            '----------------------------------------------------------

            'show information why hint appeared, if possible
            ZeigeLicenseHinweis(_licenseManager.ReasonForFail)

            ReportLabel1.Text = _licenseManager.ReasonForFail
            StatusLabel1.Text = LocalizedText.NotActivated
            StatusLabel1.ForeColor = System.Drawing.Color.Red

            Refresh()
            System.Threading.Thread.Sleep(3000)


            ActivateLicButton1.Enabled = True
            ReturnLicButton1.Enabled = False
        End If


        'messagebox für meldung anzeigen, falls programm neu gestartet werden muss 
        If m_bSWVersionCheck And m_iNumOfDaysBetweenCheckForUpadates = 1 Then
            ReportLabel1.Text &= vbCrLf & vbCrLf & "Bitte starten Sie SolidWorks neu damit die Änderungen an der Lizenz übernommen werden." & vbCrLf & m_sSWNode & "durch Calverio ausgetauscht."
        End If
        ' Drains input queued during the blocking activation before control returns to the message
        ' loop.
        ClearBuffer()
    End Sub

    ''' <summary>
    ''' Resets both outputs, then reads three values. The return value is whether the HKCU key has a
    ''' default value. The days value becomes 1 only if both helper executables exist at
    ''' ASM_EXE_FILE, which is concatenated directly with the file names, so it must end with a path
    ''' separator. Exceptions are swallowed, so results set before a failure are kept.
    ''' </summary>
    Private Shared Function CheckRegistry_SWVersionCheck(ByRef _iNumOfDaysBetweenCheckForUpadates As Integer, ByRef m_sSWNode As String) As Boolean
        _iNumOfDaysBetweenCheckForUpadates = 0
        m_sSWNode = ""
        Dim bRegistryKeySWVersionCheckExists = False
        'an- oder aushalten
        Try
            ' Registry.GetValue returns Nothing when the key is absent. The empty value name reads
            ' the key's default value.
            bRegistryKeySWVersionCheckExists = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\IxriZo\SolidWorksVersionCheck", "", Nothing)) IsNot Nothing

            Dim strASM_EXE_FILE As String = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IxriZo\SolidWorksVersionCheck", "ASM_EXE_FILE", Nothing)
            If Not strASM_EXE_FILE Is Nothing Then
                If System.IO.File.Exists(strASM_EXE_FILE & "GetDeviceID.exe") AndAlso System.IO.File.Exists(strASM_EXE_FILE & "xml2ini.exe") Then
                    _iNumOfDaysBetweenCheckForUpadates = 1
                End If
            End If

            Dim strDATEY As String = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IxriZo\SolidWorksVersionCheck", "NODE", Nothing)

            If Not String.IsNullOrEmpty(strDATEY) Then
                m_sSWNode = strDATEY
            Else
                m_sSWNode = ""
            End If

        Catch ex As Exception
        End Try


        Return bRegistryKeySWVersionCheckExists
    End Function

    ''' <summary>
    ''' Runs the executable three times on one reused Process object, with a different argument each
    ''' time. Standard output is read to the end before WaitForExit, so a full output pipe cannot
    ''' stall the child. Each run has its own Try, so one failure leaves only that output empty. It
    ''' returns False only when the file is missing, and True even if every run failed.
    ''' </summary>
    Private Function GetSysInfo(ByVal sExePath As String, ByRef sMacAddress As String, ByRef sBaseBoardSerial As String, ByRef sCPUSerial As String) As Boolean
        sMacAddress = String.Empty
        sBaseBoardSerial = String.Empty
        sCPUSerial = String.Empty

        If Not File.Exists(sExePath) Then
            Return False
        Else
            Dim proc As New Process()
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.FileName = sExePath
            proc.StartInfo.RedirectStandardOutput = True
            proc.StartInfo.CreateNoWindow = True

            Try
                proc.StartInfo.Arguments = "mac"
                proc.Start()
                ' Carriage returns are removed so the MAC text can be split on spaces later.
                sMacAddress = proc.StandardOutput.ReadToEnd().Trim().Replace(vbCr, "")
                proc.WaitForExit()
            Catch ex As Exception
            End Try

            Try
                proc.Refresh()
                proc.StartInfo.Arguments = "baseboard"
                proc.Start()
                ' Only the prefix is removed, and it is removed after the trim, so "Serial: X1"
                ' becomes " X1" with its leading space kept.
                sBaseBoardSerial = proc.StandardOutput.ReadToEnd().Trim().Replace("Serial:", "")
                proc.WaitForExit()
            Catch ex As Exception
            End Try

            Try
                proc.Refresh()
                proc.StartInfo.Arguments = "cpu"
                proc.Start()
                sCPUSerial = proc.StandardOutput.ReadToEnd().Trim().Replace("CPU:", "")
                proc.WaitForExit()
            Catch ex As Exception
            End Try

            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirrors the activation handler but passes True as the first argument to the manager and then
    ''' checks LicenseReturnSuccessful. On invalid proxy input it neither sleeps nor drains input.
    ''' Return stays enabled and Activate disabled, since the license is treated as still active.
    ''' </summary>
    Private Sub ReturnLicButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReturnLicButton1.Click

        '----------------------------------------------------------
        'start license activation
        '----------------------------------------------------------

        ActivateLicButton1.Enabled = False
        ReturnLicButton1.Enabled = False

        If UseProxyCheckBox1.Checked = True Then
            _licenseManager.WriteToStatusLog(0, "Starting license return with proxy", "", "")

            '----------------------------------------------------------
            'get values
            'default values if not set before (so no proxy is used)
            '----------------------------------------------------------

            If ProxyHostTextBox1.Text <> "" And ProxyPortTextBox1.Text <> "" Then
                Dim DatenEingetragenOK As Boolean = False

                'Anmeldedaten für Proxy müssen angegeben werden
                If UsernameTextBox1.Text <> "" Or PasswordTextBox1.Text <> "" Then
                    If UsernameTextBox1.Text <> "" And PasswordTextBox1.Text = "" Then
                        ReportLabel1.Text = LocalizedText.EnterPass
                        Refresh()
                        ActivateLicButton1.Enabled = False
                        ReturnLicButton1.Enabled = True
                        Exit Sub
                    ElseIf UsernameTextBox1.Text = "" And PasswordTextBox1.Text <> "" Then
                        ReportLabel1.Text = LocalizedText.EnterUsername
                        Refresh()
                        ActivateLicButton1.Enabled = False
                        ReturnLicButton1.Enabled = True
                        Exit Sub
                    Else
                        'Sonderregel, ist hier nicht notwendig
                        DatenEingetragenOK = True
                    End If
                Else
                    DatenEingetragenOK = True
                End If

                If DatenEingetragenOK Then
                    ReportLabel1.Text = LocalizedText.PleaseWaitLicenseReturn
                    Refresh()

                    Dim olU As String = UsernameTextBox1.Text
                    Dim olP As String = PasswordTextBox1.Text
                    Dim olPH As String = ProxyHostTextBox1.Text
                    Dim olPP As String = ProxyPortTextBox1.Text

                    ' As in activation, -1 is passed as the days value on the proxy path.
                    _licenseManager.InitWithAuthProxy(True, PRODUCT, m_ServerIP, -1, olU, olP, _info, _bEnglishErrors, olPH, olPP)

                    If _licenseManager.LicenseReturnSuccessful Then
                        _licenseManager.WriteToStatusLog(2, "License return with proxy successful!", "", "")
                        ProxyServerTrag(olU, olP, olPH, olPP)
                    End If
                End If
            Else
                ReportLabel1.Text = LocalizedText.EnterProxyIPAndPort
                Refresh()
                ActivateLicButton1.Enabled = False
                ReturnLicButton1.Enabled = True
                Exit Sub
            End If
        Else
            '----------------------------------------------------------
            'start license return
            '----------------------------------------------------------

            _licenseManager.WriteToStatusLog(0, "Starting license return without proxy", "", "")
            ReportLabel1.Text = LocalizedText.PleaseWaitLicenseReturn
            Refresh()

            _licenseManager.Init(True, PRODUCT, m_ServerIP, _NumOfDays, _info, _bEnglishErrors)
            If _licenseManager.LicenseReturnSuccessful Then
                _licenseManager.WriteToStatusLog(2, "License return with proxy successful!", "", "")
                ProxyReset()
            End If

        End If

        '----------------------------------------------------------
        'show results
        '----------------------------------------------------------


        If _licenseManager.LicensesOverall <> "" And _licenseManager.LicensesInUse <> "" Then
            TotalLicsLabel1.Visible = True
            InUseLicsLabel1.Visible = True
            LayoutInUseLicsLabel1.Visible = True
            LayoutTotalLicsLabel11.Visible = True

            TotalLicsLabel1.Text = _licenseManager.LicensesOverall
            InUseLicsLabel1.Text = _licenseManager.LicensesInUse

            Refresh()
            ' Sets an activated status once counts arrive. If the return succeeded, the block
            ' below replaces it with NotActivated.
            If _licenseManager.ProxyDetailsStored Then
                StatusLabel1.Text = LocalizedText.ActivatedWithProxy
                StatusLabel1.ForeColor = System.Drawing.Color.Blue
            Else
                StatusLabel1.Text = LocalizedText.ActivatedWithOutProxy
                StatusLabel1.ForeColor = System.Drawing.Color.Green

            End If
            Refresh()
        End If

        If _licenseManager.LicenseReturnSuccessful Then
            ' Lowers the shown in-use count locally, for example "3" to "2", unless the label is
            ' empty or holds the given text. This assumes the return freed exactly one seat.
            If InUseLicsLabel1.Text.ToString <> "nicht vorhanden" And InUseLicsLabel1.Text <> "" Then
                'InUseLicsLabel1.Text to Integer - 1
                Dim i As Integer = CType(InUseLicsLabel1.Text, Integer) - 1
                InUseLicsLabel1.Text = i.ToString
            End If
            ReportLabel1.Text = LocalizedText.LicenseReturnSuccessful
            StatusLabel1.Text = LocalizedText.NotActivated
            StatusLabel1.ForeColor = System.Drawing.Color.Red
            Refresh()

            ActivateLicButton1.Enabled = True
            ReturnLicButton1.Enabled = False

        Else
            ZeigeLicenseHinweis(_licenseManager.ReasonForFail)
            ReportLabel1.Text = _licenseManager.ReasonForFail
            Refresh()
            ActivateLicButton1.Enabled = False
            ReturnLicButton1.Enabled = True
        End If

        ' Only the return handler writes this end marker to the status log.
        _licenseManager.WriteToStatusLog(2, "## End of activation/return/reset ##", "", "")

    End Sub

    ''' <summary>
    ''' Password and username go through the encrypting helpers, which each open the key themselves.
    ''' Host and port are stored as plain text.
    ''' </summary>
    Private Sub ProxyServerTrag(olU As String, olP As String, olPH As String, olPP As String)
        Try
            WirkeProxyInRegistry(olP)
            WirkeProxyInRegistry2(olU)

            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)
            Key2.SetValue("ProxyServerHost", olPH)
            Key2.SetValue("ProxyServerPort", olPP)
            Key2.Close()
        Catch ex As Exception
            Try
                _licenseManager.WriteToStatusLog(1, "Exception while saving the proxy settings", ex.Message, System.Environment.StackTrace)
                System.Diagnostics.EventLog.WriteEntry("Licensing error", "Exception in ProxyServerTrag: " & ex.ToString, EventLogEntryType.Error)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Empties all four proxy values rather than deleting them. The readers treat an empty value as
    ''' no stored details.
    ''' </summary>
    Private Sub ProxyReset()

        Try
            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)
            Key2.SetValue("ProxyServerHost", "")
            Key2.SetValue("ProxyServerPort", "")
            Key2.SetValue("ProxyServerUsername", "")
            Key2.SetValue("ProxyServerPassword", "")
            Key2.Close()
        Catch ex As Exception
            Try
                _licenseManager.WriteToStatusLog(1, "Exception while resetting the proxy settings", ex.Message, System.Environment.StackTrace)
                System.Diagnostics.EventLog.WriteEntry("Licensing error", "Exception in ProxyReset: " & ex.ToString, EventLogEntryType.Error)
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Saves the typed server address and hides the advanced group boxes that F2Pressed shows. The
    ''' parent form height becomes 35 times the current auto-scale height, for example 13 gives 455.
    ''' </summary>
    Private Sub Button2ServerIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveIPButton1.Click
        m_ServerIP = ServerIPTextBox1.Text.ToString

        GroupBox2.Visible = False
        GroupBox5.Visible = False

        Me.ParentForm.Height = Me.ParentForm.CurrentAutoScaleDimensions.Height * 35
        Try
            Dim Key2 As RegistryKey
            Key2 = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("PWLicenseManager", RegistryKeyPermissionCheck.ReadWriteSubTree).CreateSubKey("LicenseAdmin", RegistryKeyPermissionCheck.ReadWriteSubTree)

            Key2.SetValue("ServerIP", m_ServerIP)
            Key2.Close()
        Catch ex As Exception
            Try
                _licenseManager.WriteToStatusLog(1, "Exception while saving the server IP", ex.Message, System.Environment.StackTrace)
                System.Diagnostics.EventLog.WriteEntry("Licensing error", "Exception in GetServerIPazieren: " & ex.ToString, EventLogEntryType.Error)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Called by the host with the key state. It only shows the group boxes; hiding them again is
    ''' done by the save-address button.
    ''' </summary>
    Public Sub F2Pressed(ByVal bPressed As Boolean)
        If bPressed Then
            GroupBox2.Visible = True
            GroupBox5.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' ProxyEnabled sets Checked itself, so this handler may run once more from inside it. The
    ''' second run finds Checked already True and raises no further event.
    ''' </summary>
    Private Sub UseProxyCheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseProxyCheckBox1.CheckedChanged
        If UseProxyCheckBox1.Checked Then
            ProxyEnabled()
        Else
            ProxyDisabled()
        End If
    End Sub

    ''' <summary>
    ''' Builds a license request mail whose subject holds product, version and serial, then hands it
    ''' to SendMail.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        Dim sEmpfaenger As String = "info@vendor.example"
        Dim sBetreff As String = "Lizenzanfrage " & PRODUCT & " " & VERSION & " " & _licenseManager.SolidWorksSerial
        Dim sBody As String = "Bitte senden Sie mir ein Angebot."
        sBody &= vbCrLf & vbCrLf

        SendMail(sEmpfaenger, sBetreff, sBody)
    End Sub

    ''' <summary>
    ''' Changes only the text box and the field; the registry keeps the old address until the save
    ''' button is clicked.
    ''' </summary>
    Private Sub DefaultIPButton1_Click(sender As Object, e As EventArgs) Handles DefaultIPButton1.Click
        ServerIPTextBox1.Text = DEFAULT_SERVER_IP
        m_ServerIP = DEFAULT_SERVER_IP
    End Sub

    Private Sub DefaultDNSButton1_Click(sender As Object, e As EventArgs) Handles DefaultDNSButton1.Click
        ServerIPTextBox1.Text = DEFAULT_SERVER_DNS
        m_ServerIP = DEFAULT_SERVER_DNS
    End Sub

    Private Sub LicenseControl_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        Me.Refresh()
        Me.Update()
    End Sub

    ''' <summary>
    ''' Runs the version check synchronously on load. If the request fails, sShortMsg stays empty
    ''' and the label is cleared.
    ''' </summary>
    Private Sub LicenseControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolTip1.SetToolTip(pictureBoxHelp, LocalizedText.Help)

        Dim sLongMsg As String = ""
        Dim sShortMsg As String = ""
        Dim sErrorMsg As String = ""

        If LicenseControl.CheckForNewVersion(m_ServerIP, PRODUCT, VERSION, sLongMsg, sShortMsg, sErrorMsg) Then
            label_versionInfo.Text = sShortMsg
            ' Dark red marks an available newer version, dark green an up-to-date one.
            label_versionInfo.ForeColor = Color.DarkRed
        Else
            label_versionInfo.Text = sShortMsg
            label_versionInfo.ForeColor = Color.DarkGreen
        End If
    End Sub

    Private m_sHelpPath As String = ""
    Private Sub pictureBoxHelp_Click(sender As Object, e As EventArgs) Handles pictureBoxHelp.Click
        ' The file is checked again at click time, since it may have been removed after Init.
        If m_sHelpPath <> "" AndAlso File.Exists(m_sHelpPath) Then
            Process.Start(m_sHelpPath)
        End If

    End Sub

    ''' <summary>
    ''' The opt-out is written before the panel closes, so later failures with the same reason no
    ''' longer show it.
    ''' </summary>
    Private Sub ButtonCloseHint_Click(sender As Object, e As EventArgs) Handles ButtonCloseHint.Click
        If CheckBoxDontShowThisAgain.Checked Then
            ZeigeLicenseHinweisNieWieder()
        End If
        PanelHintausblenden()
    End Sub

    ''' <summary>
    ''' Same mail as the other request links, but with a hyphen between product and version and an
    ''' empty body.
    ''' </summary>
    Private Sub LabelHint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sEmpfaenger As String = "info@vendor.example"
        Dim sBetreff As String = "Lizenzanfrage " & PRODUCT & "-" & VERSION & " " & _licenseManager.SolidWorksSerial
        Dim sBody As String = ""

        SendMail(sEmpfaenger, sBetreff, sBody)
    End Sub

    ''' <summary>
    ''' Matches the end of the reason case-insensitively. A stored DontShowHint of "1" suppresses
    ''' the panel; a failed registry read is ignored, and the panel is then shown. While the panel
    ''' is visible, all five group boxes are disabled, and only PanelHintausblenden enables them
    ''' again.
    ''' </summary>
    Private Sub ZeigeLicenseHinweis(ByVal sReasonForFail As String)
        If sReasonForFail.ToLower().EndsWith("keine lizenz") Then
            Try
                Dim keyHint As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\PWLicenseManager\LicenseHint", False)
                If keyHint IsNot Nothing AndAlso keyHint.GetValue("DontShowHint", "").ToString() = "1" Then
                    Return
                End If
            Catch
            End Try

            PanelHint.Visible = True
            PanelHint.BringToFront()
            GroupBox1.Enabled = False
            GroupBox2.Enabled = False
            GroupBox3.Enabled = False
            GroupBox4.Enabled = False
            GroupBox5.Enabled = False
        End If
    End Sub

    Private Sub PanelHintausblenden()
        PanelHint.Visible = False
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        GroupBox3.Enabled = True
        GroupBox4.Enabled = True
        GroupBox5.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the string "1", which ZeigeLicenseHinweis compares as text. Any failure is ignored,
    ''' so the hint may appear again.
    ''' </summary>
    Private Sub ZeigeLicenseHinweisNieWieder()
        Try
            Dim keyHint As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\PWLicenseManager\LicenseHint", RegistryKeyPermissionCheck.ReadWriteSubTree)
            If keyHint IsNot Nothing Then
                keyHint.SetValue("DontShowHint", "1")
                keyHint.Close()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hides and disables every proxy input and shrinks the group box to 3.3 auto-scale units. For
    ''' example, a height of 13 gives 42.9, which CInt rounds to 43.
    ''' </summary>
    Private Sub ProxyDisabled()
        ProxyHostTextBox1.Visible = False
        ProxyPortTextBox1.Visible = False
        UsernameTextBox1.Visible = False
        PasswordTextBox1.Visible = False
        ProxyHostTextBox1.Enabled = False
        ProxyPortTextBox1.Enabled = False
        UsernameTextBox1.Enabled = False
        PasswordTextBox1.Enabled = False
        LabelHostPort.Visible = False
        LabelPassword.Visible = False
        LabelUsername.Visible = False
        GroupBox1.Height = CInt(Me.CurrentAutoScaleDimensions.Height * 3.3)
    End Sub

    ''' <summary>
    ''' Setting Checked first keeps the checkbox in step when this is called from Initialize. The
    ''' box then grows to 10 auto-scale units, for example 130 for a height of 13.
    ''' </summary>
    Private Sub ProxyEnabled()
        UseProxyCheckBox1.Checked = True
        ProxyHostTextBox1.Visible = True
        ProxyPortTextBox1.Visible = True
        UsernameTextBox1.Visible = True
        PasswordTextBox1.Visible = True
        ProxyHostTextBox1.Enabled = True
        ProxyPortTextBox1.Enabled = True
        UsernameTextBox1.Enabled = True
        PasswordTextBox1.Enabled = True
        LabelHostPort.Visible = True
        LabelPassword.Visible = True
        LabelUsername.Visible = True
        GroupBox1.Height = CInt(Me.CurrentAutoScaleDimensions.Height * 10.0)
    End Sub

    ''' <summary>
    ''' Same mail as LabelHint_Click, sent to the support address instead.
    ''' </summary>
    Private Sub LinkLabelHint_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim sEmpfaenger As String = "support@vendor.example"
        Dim sBetreff As String = "Lizenzanfrage " & PRODUCT & "-" & VERSION & " " & _licenseManager.SolidWorksSerial
        Dim sBody As String = ""

        SendMail(sEmpfaenger, sBetreff, sBody)
    End Sub

    Private Sub ButtonHint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sEmpfaenger As String = "support@vendor.example"
        Dim sBetreff As String = "Lizenzanfrage " & PRODUCT & "-" & VERSION & " " & _licenseManager.SolidWorksSerial
        Dim sBody As String = ""

        SendMail(sEmpfaenger, sBetreff, sBody)
    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        OeffneServerhersteller()
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        OeffneServerhersteller()
    End Sub

    ''' <summary>
    ''' Opens the shop search with the escaped serial, or the shop start page when the serial is
    ''' empty or cannot be read.
    ''' </summary>
    Private Sub OeffneServerhersteller()
        Dim strLink As String = ""
        Try
            strLink = _licenseManager.SolidWorksSerial
        Catch
            strLink = ""
        End Try

        If Not String.IsNullOrEmpty(strLink) Then
            Process.Start("http://vendor-shop.example/shop/?dwqa-s=" & Uri.EscapeDataString(strLink))
        Else
            Process.Start("http://vendor-shop.example/index.php")
        End If
    End Sub

    ''' <summary>
    ''' Same check as on load, but it also shows msg_long in a box whenever that text is non-empty,
    ''' in either outcome.
    ''' </summary>
    Private Sub btn_checkUpdate_Click(sender As Object, e As EventArgs) Handles btn_checkUpdate.Click

        Dim sLongMsg As String = ""
        Dim sShortMsg As String = ""
        Dim sErrorMsg As String = ""

        If LicenseControl.CheckForNewVersion(m_ServerIP, PRODUCT, VERSION, sLongMsg, sShortMsg, sErrorMsg) Then
            If sLongMsg <> String.Empty Then
                MsgBox(sLongMsg, vbInformation + vbOKOnly, "Version Upgrade readily available")
            End If

            label_versionInfo.Text = sShortMsg
            label_versionInfo.ForeColor = Color.DarkRed
        Else
            If sLongMsg <> String.Empty Then
                MsgBox(sLongMsg, vbInformation + vbOKOnly, "Version Upgrade readily available")
            End If

            label_versionInfo.Text = sShortMsg
            label_versionInfo.ForeColor = Color.DarkGreen
        End If
    End Sub
    ''' <summary>
    ''' Downloads version.txt from the server and looks for the first line starting with the product
    ''' name plus "=". A numeric suffix after the last underscore is dropped first, so "Tool_3"
    ''' searches "Tool" while "Tool_Pro" stays as is. A line such as "Tool=2.5;Fix A,Fix B" against
    ''' installed "2.4" has an equal major and a higher minor, so it returns True with each remark
    ''' on its own line. Installed "3.0" against "2.9" returns False. Both versions need numeric
    ''' major and minor parts; otherwise CInt or the index throws, the Catch fills msg_error and the
    ''' result is False. With no matching line, the messages stay unchanged and the result is False.
    ''' </summary>
    Shared Function CheckForNewVersion(ByVal sServerIP As String, ByVal sProduct As String, ByVal sVersion As String, ByRef msg_long As String, ByRef msg_short As String, ByRef msg_error As String) As Boolean
        Try
            ' Erstellen Sie ein Anforderungsobjekt, dem Sie relative Quellcodesteuerelement-URIs anfügen.
            Dim myHttpWebRequest As HttpWebRequest = CType(WebRequest.Create("http://" & sServerIP & "/version.txt"), HttpWebRequest)

            ' Ermitteln Sie das HttpWebRequest, um die Antwort über das Antwortobjekt zu senden.
            myHttpWebRequest.Method = WebRequestMethods.Http.Get

            ' Ermitteln Sie, ob, oder in welche Version aktualisiert werden kann.
            Dim sVersionArr = sVersion.Split(".")

            ' Sendet die Anforderung an den Internet-Ressource und gibt
            ' zurück, das Antwortobjekt.
            Dim myHttpWebResponse As HttpWebResponse = CType(myHttpWebRequest.GetResponse(), HttpWebResponse)

            Dim sEffectiveProduct As String
            sEffectiveProduct = sProduct
            If sProduct.Contains("_") Then
                Dim sProductParts() As String = sProduct.Split("_")
                ' Only a numeric last part counts as a suffix, for example "3" in "Tool_3".
                If IsNumeric(sProductParts(UBound(sProductParts))) Then

                    sEffectiveProduct = sProduct.Substring(0, sProduct.LastIndexOf("_"))
                End If
            End If

            Dim sLine As String
            Using sr As New StreamReader(myHttpWebResponse.GetResponseStream, System.Text.Encoding.UTF8)
                ' Reads line by line while Peek reports a further character. The first matching
                ' line returns, so later entries for the same product are ignored.
                Do While sr.Peek > 0
                    sLine = sr.ReadLine
                    If sLine.StartsWith(sEffectiveProduct & "=") Then
                        Dim sEntryParts = sLine.Replace(sEffectiveProduct & "=", "").Split(";")
                        Dim sprodvers = sEntryParts(0).Split(".")
                        ' Each entry needs a ";" after the version; without one this index throws
                        ' and the Catch returns False.
                        Dim sRemarks = sEntryParts(1).Split(",")

                        'Nachprüfung verfügbare Main Version > Installierte Main Version
                        If (CInt(sprodvers(0)) > CInt(sVersionArr(0))) Then
                            msg_long = "Eine neue Hauptversion ist verfügbar: " & sProduct & " Version " & sprodvers(0) & "." & sprodvers(1) & " ist verfügbar." & vbCrLf & String.Join(vbCrLf, sRemarks) & vbCrLf & vbCrLf
                            msg_short = "Neue Version " & sprodvers(0) & "." & sprodvers(1) & " ist verfügbar." & vbCrLf & vbCrLf & String.Join(vbCrLf, sRemarks) & vbCrLf
                            Return True

                            'Nachprüfung verfügbare Minor Version > Installierte Minor Version
                        ElseIf CInt(sprodvers(0)) = CInt(sVersionArr(0)) And CInt(sprodvers(1)) > CInt(sVersionArr(1)) Then
                            msg_long = "Eine neue Nebenversion ist verfügbar: " & sProduct & " Version " & sprodvers(0) & "." & sprodvers(1) & " ist verfügbar." & vbCrLf & String.Join(vbCrLf, sRemarks) & vbCrLf & vbCrLf
                            msg_short = "Neue Version " & sprodvers(0) & "." & sprodvers(1) & " ist verfügbar." & vbCrLf & vbCrLf & String.Join(vbCrLf, sRemarks) & vbCrLf
                            Return True

                        Else
                            msg_long = "Sie arbeiten mit der neusten Version von " & sProduct & "."
                            msg_short = "Sie sind aktuell."
                            Return False
                        End If
                    End If
                Loop
            End Using
            myHttpWebResponse.Close()

        Catch ex As Exception
            msg_error = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the device name from the MAC and writes it to the registry. On success it runs the
    ''' activation handler directly with empty sender and event arguments. The button is hidden
    ''' after either outcome.
    ''' </summary>
    Private Sub btn_Register_Click(sender As Object, e As EventArgs) Handles btn_Register.Click
        Dim strGeraetename As String = GetHardwareNameByMacAddress(m_sMacAdd)
        If Not String.IsNullOrEmpty(strGeraetename) Then
            Dim strGeraet = "SWX" & strGeraetename
            SWXSerialTextBox.Text = strGeraet

            If SaveHardwareNameToRegistry(strGeraet) Then
                MessageBox.Show("Das Gerät wurde erfolgreich registriert." & vbCrLf & strGeraet & " wird beim nächsten Start von SolidWorks aktiv." & vbCrLf & vbCrLf & "Sie können SW direkt starten - Lizenzdatei wird automatisch erstellt" & vbCrLf & vbCrLf & "Eine MessageBox gibt darüber Auskunft wenn SolidWorks mit einer freien Lizenz betrieben wird.", "SolidWorks - Lizenzstatus", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ActivateLicButton1_Click(Nothing, Nothing)
            Else
                MessageBox.Show("Das Geräte konnten nicht richtig registriert werden." & vbCrLf & strGeraet & " wird beim nächsten Start von SolidWorks NICHT aktiv." & vbCrLf & vbCrLf & "Das Programm muss als Administrator ausgeführt werden - Lizenzdatei wird NICHT automatisch erstellt" & vbCrLf & vbCrLf & " Bitte starten Sie das Programm als Administrator bzw. wenden Sie sich an unseren Service.", "SolidWorks - Lizenzstatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            btn_Register.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same request mail as LinkLabel1, with the name, e-mail and company fields and the serial
    ''' added to the body.
    ''' </summary>
    Private Sub ButtonVersenden_Click(sender As Object, e As EventArgs) Handles ButtonVersenden.Click
        Dim sEmpfaenger As String = "info@vendor.example"
        Dim sBetreff As String = "Lizenzanfrage " & PRODUCT & " " & VERSION & " " & _licenseManager.SolidWorksSerial
        Dim sBody As String = "Bitte senden Sie mir ein Angebot für eine Lizenz. Meine Kontaktdaten:"
        sBody &= vbCrLf & vbCrLf
        sBody = sBody & "Vorname / Name: " & TextBoxVornameNachname.Text & vbCrLf
        sBody = sBody & "E-Mail: " & TextBoxEMail.Text & vbCrLf
        sBody = sBody & "Firma: " & TextBoxFirma.Text & vbCrLf
        sBody = sBody & "Seriennummer: " & _licenseManager.SolidWorksSerial & vbCrLf
        sBody = sBody & "Anfrage zu Produkt: " & PRODUCT & " " & VERSION & vbCrLf

        SendMail(sEmpfaenger, sBetreff, sBody)
    End Sub

    ''' <summary>
    ''' Uses Outlook only when it is already running; otherwise it falls back to a mailto link for
    ''' the default mail client.
    ''' </summary>
    Private Sub SendMail(ByVal sEmpfaenger As String, ByVal sBetreff As String, ByVal sBody As String)
        Dim outlookapp As Outlook.Application = GetOutlookApp()

        If Not IsNothing(outlookapp) Then
            OutlookSendEmail(outlookapp, sEmpfaenger, sBetreff, sBody)
        Else
            DefaultMailClientSendEmail(sEmpfaenger, sBetreff, sBody)
        End If
    End Sub

    ''' <summary>
    ''' Creates a mail item, saves it as a draft and displays it. Display(False) returns without
    ''' waiting for the window to close. The COM object is released in Finally, and any error is
    ''' shown in a message box.
    ''' </summary>
    Private Sub OutlookSendEmail(ByVal oApp As Outlook.Application, ByVal sEmpfaenger As String, ByVal sBetreff As String, ByVal sBody As String)

        Dim oMsg As Outlook.MailItem = Nothing

        Try
            'Create the message
            oMsg = TryCast(oApp.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)

            oMsg.To = sEmpfaenger
            oMsg.Subject = sBetreff
            oMsg.Body = sBody

            oMsg.Save()
            CType(oMsg, Outlook._MailItem).Display(False) 'modal

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If Not oMsg Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oMsg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Attaches to a running Outlook through GetActiveObject and never starts one. It returns
    ''' Nothing when no OUTLOOK process exists.
    ''' </summary>
    Private Shared Function GetOutlookApp() As Outlook.Application
        Dim oApp As Outlook.Application = Nothing
        If Process.GetProcessesByName("OUTLOOK").Count > 0 Then
            oApp = CType(Runtime.InteropServices.Marshal.GetActiveObject("Outlook.Application"), Outlook.Application)
        End If

        Return oApp
    End Function

    ''' <summary>
    ''' Shows the inbox only when Outlook has no active window. Finally releases each COM reference
    ''' and runs two collect-and-finalize passes, so the runtime wrappers are freed even after the
    ''' early Exit Sub.
    ''' </summary>
    Private Shared Sub ActivateOutlook(ByVal oApp As Outlook.Application)
        Dim oWin As Object = Nothing
        Dim oNS As Outlook.NameSpace = Nothing
        Dim oFolder As Outlook.MAPIFolder = Nothing

        Try
            oWin = oApp.ActiveWindow()
            If oWin IsNot Nothing Then Exit Sub

            oNS = oApp.GetNamespace("MAPI")
            oFolder = oNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            oFolder.Display()
        Finally
            If Not oFolder Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oFolder)
            End If
            oFolder = Nothing

            If Not oNS Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oNS)
            End If
            oNS = Nothing

            If Not oWin Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oWin)
            End If
            oWin = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Cuts subjects of 200 characters or more to 198 before escaping, so a 250-character subject
    ''' becomes 198 while a 199-character one is kept. Subject and body are escaped with
    ''' EscapeDataString so they survive as mailto query values.
    ''' </summary>
    Private Sub DefaultMailClientSendEmail(ByVal sEmpfaenger As String, ByVal sBetreff As String, ByVal sBody As String)
        If sBetreff.Length >= 200 Then
            sBetreff = sBetreff.Substring(0, 198)
        End If

        Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", sEmpfaenger, System.Uri.EscapeDataString(sBetreff), System.Uri.EscapeDataString(sBody)))
    End Sub


End Class
End Namespace
