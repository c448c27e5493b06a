Imports Microsoft.Win32
Imports PWLicenseManager_Lib
Imports PWLicenseManager_Lib.PWLicenseManager3
Imports Xunit

Public Class ServerFixture
    Inherits LicenseServerRun

    ''' <summary>
    ''' The registry that the library writes must be Mono's file registry in a temp folder (HOME and MONO_REGISTRY_PATH).
    ''' </summary>
    Public Sub New()
        MyBase.New("Other=9.9;x" & vbCrLf & "PWSimExtender=2.1;Fatigue,Export" & vbCrLf)
        Dim sTemp As String = IO.Path.GetTempPath()
        If Not (If(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "").StartsWith(sTemp) And Environment.GetFolderPath(Environment.SpecialFolder.Personal).StartsWith(sTemp)) Then
            ' The base constructor already started the server process, and a fixture whose
            ' constructor throws is never disposed, so it is stopped here.
            Dispose()
            Throw New InvalidOperationException("Run the tests with HOME and MONO_REGISTRY_PATH in a temp folder.")
        End If
    End Sub
End Class

''' <summary>
''' All tests share the fixture server and the same registry, so storing or deleting proxy settings
''' in one test changes what others see.
''' </summary>
Public Class LicenseManagerTests
    Implements IClassFixture(Of ServerFixture)

    Const PRODUCT As String = "PWSimExtender_2024"
    Private ReadOnly m_Server As ServerFixture

    Public Sub New(ByVal server As ServerFixture)
        m_Server = server
    End Sub

    Private Shared Function NewManager() As PWLicenseManager3
        Dim lm As New PWLicenseManager3()
        ' LicenseActivateForm hands this pass to the dialog.
        lm.AccessPass2 = License_Tormebex.liLicenseKey
        Return lm
    End Function

    Private Shared Sub StoreProxy(ByVal sHost As String, ByVal sPort As String)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\PWLicenseManager\LicenseAdmin")
        key.SetValue("ProxyServerHost", sHost)
        key.SetValue("ProxyServerPort", sPort)
        key.Close()
    End Sub

    <Fact>
    Public Sub SilentActivationIsRefusedWithTheServersReason()
        Dim lm As PWLicenseManager3 = NewManager()
        lm.LicenseActivateSilent(m_Server.Address, PRODUCT, 90, "test", True, 5000, "2.0")
        Assert.False(lm.LicenseIsValid)
        Assert.EndsWith("keine Lizenz", lm.ReasonForFail)
    End Sub

    <Fact>
    Public Sub ActivationGoesThroughTheStoredProxy()
        StoreProxy("127.0.0.1", m_Server.Port.ToString())
        Dim lm As PWLicenseManager3 = NewManager()
        Assert.True(lm.ProxyDetailsStored)
        ' Loopback addresses never go through a proxy: this name is reached through the proxy (the stand-in) alone.
        lm.InitWithAuthProxy(False, PRODUCT, "licence-server.invalid", 90, "", "", "proxytest")
        Assert.False(lm.LicenseIsValid)
        Assert.EndsWith("keine Lizenz", lm.ReasonForFail)
    End Sub

    <Fact>
    Public Sub WithoutStoredProxyNoRequestIsSent()
        ' Removes any proxy stored by another test; False lets the call pass when the key is
        ' already gone.
        Registry.CurrentUser.CreateSubKey("Software\PWLicenseManager").DeleteSubKeyTree("LicenseAdmin", False)
        Dim lm As PWLicenseManager3 = NewManager()
        Assert.False(lm.ProxyDetailsStored)
        ' With nothing stored, CInt on the empty port fails before any request, so the server
        ' never sees this info text.
        lm.InitWithAuthProxy(False, PRODUCT, m_Server.Address, 90, "", "", "noproxytest")
        Assert.False(lm.LicenseIsValid)
        Assert.NotEqual("", lm.ReasonForFail)
        Assert.DoesNotContain("noproxytest", m_Server.Output)
    End Sub

    <Fact>
    Public Sub ReturnIsRefused()
        Dim lm As PWLicenseManager3 = NewManager()
        Assert.False(lm.LicenseReturnSilent(m_Server.Address, PRODUCT, "test", True, 5000))
        Assert.False(lm.LicenseReturnSuccessful)
        Assert.EndsWith("keine Lizenz", lm.ReasonForFail)
    End Sub

    <Fact>
    Public Sub NoLocalLicenseAfterARefusal()
        Dim lm As PWLicenseManager3 = NewManager()
        ' The refusal adds nothing to the shared licence store, so the check finds no licence.
        lm.Init(False, PRODUCT, m_Server.Address, 90, "test")
        Assert.False(lm.CheckLocalLicenseExistsAndValid(PRODUCT))
    End Sub

    <Fact>
    Public Sub LicenseDialogOpensActivatesAndReturns()
        Dim lm As PWLicenseManager3 = NewManager()
        lm.LicenseActivateForm(m_Server.Address, PRODUCT, 90, "formtest", True, 5000, "2.0", "", True)
        ' serial= is empty as no serial is stored in the temporary registry; the line shows the
        ' dialog sent an activation request.
        Assert.Contains("action=activate&product=" & PRODUCT & "&serial=&info=formtest", m_Server.Output)
        Assert.False(lm.CheckLocalLicenseExistsAndValid(PRODUCT))
    End Sub

    <Fact>
    Public Sub VersionListReportsNewerAndCurrentVersion()
        Dim sLong As String = "", sShort As String = "", sError As String = ""
        ' True at 2.0, with 2.1 in the short text and Export in the long one; False at 2.1 with no
        ' error.
        Assert.True(LicenseControl.CheckForNewVersion(m_Server.Address, PRODUCT, "2.0", sLong, sShort, sError))
        Assert.Contains("2.1", sShort)
        Assert.Contains("Export", sLong)
        Assert.False(LicenseControl.CheckForNewVersion(m_Server.Address, PRODUCT, "2.1", sLong, sShort, sError))
        Assert.Equal("Sie sind aktuell.", sShort)
        Assert.Equal("", sError)
    End Sub

    <Fact>
    Public Sub DetailsAndErrorTextAfterARefusal()
        Dim lm As PWLicenseManager3 = NewManager()
        lm.Init(False, PRODUCT, m_Server.Address, 90, "test")
        ' The counts come from the refusal's own lines; the expiry stays "" on a fresh instance.
        Assert.Equal("0", lm.LicensesInUse)
        Assert.Equal("0", lm.LicensesOverall)
        Assert.Equal("", lm.LicenseExpiresDate)
        Assert.NotNull(lm.SolidWorksSerial)
        Assert.Contains(lm.ReasonForFail, lm.ErrorText)
    End Sub

    <Fact>
    Public Sub UnreachableServerFailsWithAReason()
        ' Nothing listens on this port, so the connection is refused and both requests fail with a
        ' text.
        Dim sAddress As String = "127.0.0.1:" & LicenseServerRun.FreePort()
        Dim lm As PWLicenseManager3 = NewManager()
        lm.Init(False, PRODUCT, sAddress, 90, "test")
        Assert.False(lm.LicenseIsValid)
        Assert.NotEqual("", lm.ReasonForFail)
        Assert.NotEqual("", lm.ErrorText)

        Dim sLong As String = "", sShort As String = "", sError As String = ""
        Assert.False(LicenseControl.CheckForNewVersion(sAddress, PRODUCT, "2.0", sLong, sShort, sError))
        Assert.NotEqual("", sError)
    End Sub

    <Fact>
    Public Sub MalformedVersionListIsReportedAsError()
        ' This line has a version but no ';' part and must come back as an error.
        Using server As New LicenseServerRun("PWSimExtender=3" & vbCrLf)
            Dim sLong As String = "", sShort As String = "", sError As String = ""
            Assert.False(LicenseControl.CheckForNewVersion(server.Address, PRODUCT, "2.0", sLong, sShort, sError))
            Assert.NotEqual("", sError)
        End Using
    End Sub
End Class
