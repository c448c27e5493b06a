Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports LocalizedResources

Namespace PWLicenseManager_Lib.PWLicenseManager3
    ''' <summary>
    ''' Activates, returns and checks a licence at the licence server ("http://" &amp; server &amp; "/license?..."),
    ''' and keeps the activated licence and its expiry date for this process.
    ''' The server answers in lines "Key=Value": Result (OK or Refused), Reason, Expires (yyyy-MM-dd), InUse, Overall.
    ''' </summary>
    Public Class PWLicenseManager3
        Implements IPWLicenseManager3

        ''' <summary>
        ''' Key under HKEY_CURRENT_USER that ReadAdminValue reads for the stored proxy host and
        ''' port; this class only reads it.
        ''' </summary>
        Private Const REG_ADMIN As String = "Software\PWLicenseManager\LicenseAdmin"
        ''' <summary>
        ''' The licences the server has activated in this process (product, expiry date): only the server's answer puts one here.
        ''' </summary>
        Private Shared ReadOnly s_Licenses As New Dictionary(Of String, String)

        ''' <summary>
        ''' Results of the last server call on this instance; ResetResult clears all of them except
        ''' m_sLicenseExpiresDate, which carries over between calls.
        ''' </summary>
        Private m_bLicenseIsValid As Boolean = False
        Private m_bLicenseReturnSuccessful As Boolean = False
        Private m_sReasonForFail As String = ""
        Private m_sLicenseExpiresDate As String = ""
        Private m_sLicensesInUse As String = ""
        Private m_sLicensesOverall As String = ""
        Private m_sErrorText As String = ""
        ''' <summary>
        ''' Milliseconds per server request; the RequestTimeoutInMS setter changes it only to a
        ''' positive value.
        ''' </summary>
        Private m_iRequestTimeoutInMS As Integer = 15000
        Private m_sAccessPass As String = ""
        Private m_sAccessPass2 As String = ""

        ''' <summary>
        ''' With Nothing as proxy HttpWebRequest connects directly, not even through the system
        ''' default proxy.
        ''' </summary>
        Public Sub Init(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, _
                        Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False) Implements IPWLicenseManager3.Init
            AskServer(bReturnLicense, sProduct, sServerIP, sInfo, Nothing)
        End Sub

        ''' <summary>
        ''' Without a proxy host and port the stored ones (DefaultProxyHost, DefaultProxyPort) are used.
        ''' </summary>
        Public Sub InitWithAuthProxy(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, _
                                     sAuthUsername As String, sAuthPassword As String, _
                                     Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False, Optional sProxyHost As String = "", Optional sProxyPort As String = "") Implements IPWLicenseManager3.InitWithAuthProxy
            ' Or evaluates both sides, and if either value is empty both are replaced by the
            ' stored pair, so a host given without a port is dropped; with nothing stored both
            ' stay empty.
            If sProxyHost = "" Or sProxyPort = "" Then
                sProxyHost = DefaultProxyHost
                sProxyPort = DefaultProxyPort
            End If

            Dim proxy As WebProxy = Nothing
            Try
                ' CInt fails on an empty or non-numeric port, for example "" when nothing is
                ' stored, which ends the call here with a reason and no request sent; "8080" gives
                ' port 8080.
                proxy = New WebProxy(sProxyHost, CInt(sProxyPort))
            Catch ex As Exception
                ' Clears the results of an earlier call before this failure is recorded; the
                ' level-1 log then sets ErrorText to "Proxy missing: ...".
                ResetResult()
                m_sReasonForFail = "No valid proxy host and port: " & ex.Message
                WriteToStatusLog(1, "Proxy missing", m_sReasonForFail, "")
                Exit Sub
            End Try

            ' Without a user name the proxy is used without credentials.
            If sAuthUsername <> "" Then
                proxy.Credentials = New NetworkCredential(sAuthUsername, sAuthPassword)
            End If
            AskServer(bReturnLicense, sProduct, sServerIP, sInfo, proxy)
        End Sub

        Private Sub ResetResult()
            m_bLicenseIsValid = False
            m_bLicenseReturnSuccessful = False
            m_sReasonForFail = ""
            m_sErrorText = ""
            m_sLicensesInUse = ""
            m_sLicensesOverall = ""
        End Sub

        ''' <summary>
        ''' Sends one GET request and reads the whole reply. A transport failure leaves the
        ''' exception message as reason, any answer but Result=OK leaves the server's Reason, and
        ''' only Result=OK changes s_Licenses.
        ''' </summary>
        Private Sub AskServer(bReturnLicense As Boolean, sProduct As String, sServerIP As String, sInfo As String, proxy As IWebProxy)
            ResetResult()

            Dim answer As New Dictionary(Of String, String)
            Try
                Dim sUrl As String = "http://" & sServerIP & "/license?action=" & If(bReturnLicense, "return", "activate") & _
                    "&product=" & Uri.EscapeDataString(sProduct) & "&serial=" & Uri.EscapeDataString(SolidWorksSerial) & "&info=" & Uri.EscapeDataString(sInfo)
                Dim request As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
                request.Timeout = m_iRequestTimeoutInMS
                request.Proxy = proxy

                ' GetResponse throws a WebException on a timeout, a refused connection or a
                ' non-success status such as 404; all of them land in the Catch below.
                Using response As WebResponse = request.GetResponse()
                    Using sr As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                        For Each sLine As String In sr.ReadToEnd().Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                            Dim iPos As Integer = sLine.IndexOf("=")
                            ' The key ends at the first '=', so a value may contain '='; lines
                            ' without '=' or starting with it are skipped, and a repeated key
                            ' keeps its last value.
                            If iPos > 0 Then answer(sLine.Substring(0, iPos)) = sLine.Substring(iPos + 1)
                        Next
                    End Using
                End Using
            Catch ex As Exception
                m_sReasonForFail = ex.Message
                WriteToStatusLog(1, "License server request failed", ex.Message, ex.StackTrace)
                Exit Sub
            End Try

            ' Copied whatever the result, so a refusal carrying InUse=0 and Overall=0 still
            ' reports "0"; after a failed request both stay "".
            If answer.ContainsKey("InUse") Then m_sLicensesInUse = answer("InUse")
            If answer.ContainsKey("Overall") Then m_sLicensesOverall = answer("Overall")

            ' Exact, case-sensitive match: a missing Result or "ok" counts as a refusal.
            If answer.ContainsKey("Result") AndAlso answer("Result") = "OK" Then
                ' s_Licenses is shared by all instances, so every access to it is locked.
                SyncLock s_Licenses
                    If bReturnLicense Then
                        ' Removing a product that was never activated does nothing, and the return
                        ' still counts as successful.
                        s_Licenses.Remove(sProduct)
                        m_sLicenseExpiresDate = ""
                        m_bLicenseReturnSuccessful = True
                    Else
                        ' Without an Expires line the expiry left from an earlier call of this
                        ' instance is stored, or "" on a fresh one, which
                        ' CheckLocalLicenseExistsAndValid then rejects.
                        If answer.ContainsKey("Expires") Then m_sLicenseExpiresDate = answer("Expires")
                        s_Licenses(sProduct) = m_sLicenseExpiresDate
                        m_bLicenseIsValid = True
                    End If
                End SyncLock
            Else
                ' ResetResult emptied the reason, so with no Reason line it stays ""; the log call
                ' still sets ErrorText.
                If answer.ContainsKey("Reason") Then m_sReasonForFail = answer("Reason")
                WriteToStatusLog(1, "License server refused", m_sReasonForFail, "")
            End If
        End Sub

        ''' <summary>
        ''' Hands the dialog the pass set through AccessPass2, so that property must be set
        ''' beforehand.
        ''' </summary>
        Public Sub LicenseActivateForm(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, _
                                       IN_iTimeout As Integer, IN_sVersion As String, IN_sHelpPDFpath As String, IN_bActivateOnInit As Boolean, Optional IN_lHWND As Long = Nothing) Implements IPWLicenseManager3.LicenseActivateForm
            Using frm As New LicenseForm(m_sAccessPass2, IN_sServerIP, IN_sProduct, IN_iNumOfDaysForUpdateCheck, IN_sInfo, IN_bEnglishErrors, IN_iTimeout, IN_sVersion, IN_sHelpPDFpath, IN_lHWND)
                frm.bForceActivation = IN_bActivateOnInit
                Try
                    ' Only ObjectDisposedException is caught; logging it at level 0 leaves
                    ' ErrorText unchanged, and other exceptions reach the caller.
                    frm.ShowDialog()
                Catch ex As ObjectDisposedException
                    ' The form disposes itself while loading when the licence control fails to initialize.
                    WriteToStatusLog(0, "License form closed while loading", ex.Message, "")
                End Try
            End Using
        End Sub

        Public Sub LicenseActivateSilent(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, _
                                         IN_iTimeout As Integer, IN_sVersion As String) Implements IPWLicenseManager3.LicenseActivateSilent
            ' A timeout of zero or less is ignored, keeping the previous one (15000 ms by
            ' default).
            RequestTimeoutInMS = IN_iTimeout
            Init(False, IN_sProduct, IN_sServerIP, IN_iNumOfDaysForUpdateCheck, IN_sInfo, IN_bEnglishErrors)
        End Sub

        Public Function LicenseReturnSilent(IN_sServerIP As String, IN_sProduct As String, IN_sInfo As String, IN_bEnglishErrors As Boolean, IN_iReqTimeoutinMS As Integer) As Boolean Implements IPWLicenseManager3.LicenseReturnSilent
            RequestTimeoutInMS = IN_iReqTimeoutinMS
            ' True only when the server answered Result=OK.
            Init(True, IN_sProduct, IN_sServerIP, -1, IN_sInfo, IN_bEnglishErrors)
            Return m_bLicenseReturnSuccessful
        End Function

        ''' <summary>
        ''' Asks no server: it only finds an expiry stored by a successful activation in this
        ''' process, by any instance, and gives False when the product is absent or its expiry is
        ''' not yyyy-MM-dd.
        ''' </summary>
        Public Function CheckLocalLicenseExistsAndValid(sProduct As String) As Boolean Implements IPWLicenseManager3.CheckLocalLicenseExistsAndValid
            Dim sExpires As String = ""
            SyncLock s_Licenses
                If Not s_Licenses.TryGetValue(sProduct, sExpires) Then Return False
            End SyncLock

            Dim dExpires As DateTime
            If Not DateTime.TryParseExact(sExpires, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dExpires) Then Return False

            ' Set only after a successful parse, so even an instance that never activated then
            ' reports the stored expiry.
            m_sLicenseExpiresDate = sExpires
            ' Both sides are midnight dates, so a licence expiring "2030-01-31" is valid on that
            ' day and invalid from the next.
            Return dExpires >= DateTime.Today
        End Function

        ''' <summary>
        ''' Level 1 also sets ErrorText to "message: detail". Each entry is appended to
        ''' PWLicenseManager.log in the temp folder with a sortable timestamp; a failed write is
        ''' swallowed, so logging never throws.
        ''' </summary>
        Public Sub WriteToStatusLog(iLevel As Integer, sMessage As String, sDetail As String, sStackTrace As String)
            If iLevel = 1 Then m_sErrorText = sMessage & ": " & sDetail
            Try
                File.AppendAllText(Path.Combine(Path.GetTempPath(), "PWLicenseManager.log"), _
                                   DateTime.Now.ToString("s") & " [" & iLevel & "] " & sMessage & " " & sDetail & " " & sStackTrace & vbCrLf)
            Catch
            End Try
        End Sub

        Public ReadOnly Property LicenseIsValid As Boolean Implements IPWLicenseManager3.LicenseIsValid
            Get
                Return m_bLicenseIsValid
            End Get
        End Property

        Public ReadOnly Property LicenseReturnSuccessful As Boolean Implements IPWLicenseManager3.LicenseReturnSuccessful
            Get
                Return m_bLicenseReturnSuccessful
            End Get
        End Property

        Public ReadOnly Property ReasonForFail As String Implements IPWLicenseManager3.ReasonForFail
            Get
                Return m_sReasonForFail
            End Get
        End Property

        Public ReadOnly Property LicenseExpiresDate As String Implements IPWLicenseManager3.LicenseExpiresDate
            Get
                Return m_sLicenseExpiresDate
            End Get
        End Property

        ''' <summary>
        ''' The first serial number stored under the registry key that LocalizedText names, or "" when there is none.
        ''' </summary>
        Public ReadOnly Property SolidWorksSerial As String Implements IPWLicenseManager3.SolidWorksSerial
            Get
                ' Any registry error gives "" instead of an exception.
                Try
                    Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(LocalizedText.SOFTWARESolidWorksLicensesSerialNumbers)
                    If key IsNot Nothing Then
                        ' Returns on the first value, so only the first serial is used; a key
                        ' without values gives "".
                        For Each sName As String In key.GetValueNames()
                            Return CStr(key.GetValue(sName, ""))
                        Next
                    End If
                Catch ex As Exception
                End Try
                Return ""
            End Get
        End Property

        Public ReadOnly Property LicensesInUse As String Implements IPWLicenseManager3.LicensesInUse
            Get
                Return m_sLicensesInUse
            End Get
        End Property

        Public ReadOnly Property LicensesOverall As String Implements IPWLicenseManager3.LicensesOverall
            Get
                Return m_sLicensesOverall
            End Get
        End Property

        Public ReadOnly Property DefaultProxyHost As String Implements IPWLicenseManager3.DefaultProxyHost
            Get
                Return ReadAdminValue("ProxyServerHost")
            End Get
        End Property

        Public ReadOnly Property DefaultProxyPort As String Implements IPWLicenseManager3.DefaultProxyPort
            Get
                Return ReadAdminValue("ProxyServerPort")
            End Get
        End Property

        Public ReadOnly Property ProxyDetailsStored As Boolean Implements IPWLicenseManager3.ProxyDetailsStored
            Get
                ' Reads the registry for both values; both must be non-empty.
                Return DefaultProxyHost <> "" And DefaultProxyPort <> ""
            End Get
        End Property

        Private Shared Function ReadAdminValue(sName As String) As String
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(REG_ADMIN)
            ' A missing key or value gives ""; CStr turns a numeric value such as 8080 into
            ' "8080".
            If key Is Nothing Then Return ""
            Dim sValue As String = CStr(key.GetValue(sName, ""))
            key.Close()
            Return sValue
        End Function

        Public WriteOnly Property RequestTimeoutInMS As Integer Implements IPWLicenseManager3.RequestTimeoutInMS
            Set(value As Integer)
                If value > 0 Then m_iRequestTimeoutInMS = value
            End Set
        End Property

        Public WriteOnly Property AccessPass As String Implements IPWLicenseManager3.AccessPass
            Set(value As String)
                m_sAccessPass = value
            End Set
        End Property

        Public WriteOnly Property AccessPass2 As String Implements IPWLicenseManager3.AccessPass2
            Set(value As String)
                m_sAccessPass2 = value
            End Set
        End Property

        Public ReadOnly Property ErrorText As String Implements IPWLicenseManager3.ErrorText
            Get
                Return m_sErrorText
            End Get
        End Property
    End Class
End Namespace
