' Shows a license control in a dialog that stays hidden until the license check passes. The
' constructor runs the designer setup and then Init, which stores the settings and sets the
' thread's UI culture. The Load handler passes the stored settings to CustomLicControl, sizes the
' window and, if asked, gives it an owner. It then validates the license, and only after that
' fills in the captions and shows the form. F2 enlarges the dialog.
Imports System.Configuration.Install
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security.Cryptography


Namespace PWLicenseManager_Lib
Public Class LicenseForm

    ''' <summary>
    ''' Raw Win32 call, used here only with GWL_HWNDPARENT to change which window owns this one.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowLong")> _
    Private Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function

    Private sServerIP As String
    Private sAboutText As String
    Private sVersion As String
    Private sInfo As String

    '------------------------------------------------------------
    Private iNumOfDaysForUpdateCheck As Integer
    Private bEnglishErrors As Boolean
    Private iTimeout As Integer
    Private sHelpPath As String

    '------------------------------------------------------------
    Private Const GWL_HWNDPARENT As Integer = -8

    ''' <summary>
    ''' Load compares this with License_Tormebex.liLicenseKey. If they differ, the form stays hidden
    ''' and none of the other settings are used.
    ''' </summary>
    Dim sAccessPass As String = ""
    ''' <summary>
    ''' Handle of the owner window. The default of -1 means the owner is left unset.
    ''' </summary>
    Dim lHWND As Long

    ''' <summary>
    ''' Load passes this to CustomLicControl.Initialize, so it takes effect only if it is set before
    ''' the form is shown.
    ''' </summary>
    Public bForceActivation As Boolean = False
    ''' <summary>
    ''' Reset to False on each Load. It becomes True only when initialization succeeds and the
    ''' license manager reports a valid license.
    ''' </summary>
    Private b_bValidLicense As Boolean = False

    '------------------------------------------------------------
    Public Sub New(ByVal sInAccessPass As String, ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, Optional ByVal IN_bEnglishErrors As Boolean = False, Optional ByVal IN_iTimeout As Integer = 15000, Optional ByVal IN_sVersion As String = "", Optional ByVal IN_sHelpPath As String = "", Optional ByVal IN_lHWND As Long = -1)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Init(sInAccessPass, IN_sServerIP, IN_sProduct, IN_iNumOfDaysForUpdateCheck, IN_sInfo, IN_bEnglishErrors, IN_iTimeout, IN_sVersion, IN_sHelpPath, IN_lHWND)
    End Sub

    '------------------------------------------------------------
    Private Function SetWindowOwner(ByVal hWnd As IntPtr, ByVal iOwnerHwnd As Integer) As Integer
        ' Setting GWL_HWNDPARENT on a top-level window changes its owner. This keeps the dialog
        ' tied to the caller's window.
        Return SetWindowLong(hWnd, GWL_HWNDPARENT, iOwnerHwnd)
    End Function

    '------------------------------------------------------------
    Public Sub Init(ByVal sInAccessPass As String, ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, Optional ByVal IN_bEnglishErrors As Boolean = False, Optional ByVal IN_iTimeout As Integer = 15000, Optional ByVal IN_sVersion As String = "", Optional ByVal IN_sHelpPath As String = "", Optional ByVal IN_lHWND As Long = -1)
        sAccessPass = sInAccessPass

        sServerIP = IN_sServerIP
        sAboutText = IN_sProduct

        iNumOfDaysForUpdateCheck = IN_iNumOfDaysForUpdateCheck
        sInfo = IN_sInfo
        bEnglishErrors = IN_bEnglishErrors
        iTimeout = IN_iTimeout

        sVersion = IN_sVersion
        lHWND = IN_lHWND
        sHelpPath = IN_sHelpPath

        ' ChangeUICulture sets the calling thread's UI culture. Resource strings read later on
        ' that thread, including those used in Load, follow this choice.
        If bEnglishErrors Then
            My.Application.ChangeUICulture("en-GB")
        Else
            My.Application.ChangeUICulture("")
        End If
    End Sub

    Private Sub LicenseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Hidden first, so nothing is displayed unless every check below passes.
        Me.Visible = False
        b_bValidLicense = False

        If sAccessPass = License_Tormebex.liLicenseKey Then
            CustomLicControl.Init(sAccessPass, sServerIP, sAboutText, iNumOfDaysForUpdateCheck, sInfo, bEnglishErrors, iTimeout, sVersion, sHelpPath)
            ' The size scales with the control's auto-scale dimensions. For example, with 6 by 13
            ' the form becomes 88*6 by 30*13, which is 528 by 390 pixels.
            Me.Width = CInt(CustomLicControl.CurrentAutoScaleDimensions.Width * 88)
            Me.Height = CInt(CustomLicControl.CurrentAutoScaleDimensions.Height * 30)

            Try

                'Do not set HWND if -1
                If lHWND <> -1 Then
                    ' lHWND becomes the dialog's owner window. CInt throws if the value is outside
                    ' the Integer range, and the Catch below logs that.
                    SetWindowOwner(Me.Handle, CInt(lHWND))
                End If

            Catch exc As Exception
                Try
                    ' Writing to the event log can itself throw, so that failure is caught and
                    ' ignored.
                    System.Diagnostics.EventLog.WriteEntry(MyServiceName, "Error: " & exc.ToString, EventLogEntryType.Error)
                Catch excc As Exception

                End Try
            End Try
            '--------------------------------------------
            '-- Initialize Custom license control
            '--------------------------------------------
            If Not CustomLicControl.Initialize(bForceActivation) Then
                Try
                    System.Diagnostics.EventLog.WriteEntry(MyServiceName, "Failed to validate license", EventLogEntryType.Error)
                Catch exc As Exception
                    '----Do nothing
                End Try

                '---------------------------------------------------
                '-- License no longer valid
                '---------------------------------------------------
                MyBase.Dispose()
                ' Closing here and leaving with Exit Sub skips the caption setup and the final
                ' show, so b_bValidLicense stays False.
                Me.Close()
                Exit Sub
            Else
                If CustomLicControl._licenseManager.LicenseIsValid Then
                    b_bValidLicense = True
                End If
            End If

            'This code set the About Box title and subtitle
            Dim iIndex As Integer = sAboutText.LastIndexOf(My.Resources.VersionRetrieve)
            Dim sTitle As String = My.Resources.CopyrightText
            If iIndex > -1 Then
                sTitle = sAboutText.Substring(0, iIndex)
            End If

            ' The window caption uses this library's assembly version, while the subtitle below
            ' uses the sVersion passed in by the caller.
            Me.Text = "About " + Me.GetType().Assembly.GetName().Version.ToString() + ")"
            CustomLicControl.lb_subtitle.Text = sTitle & My.Resources.SeparatorNormal & sVersion & ")"

            Me.Visible = True
        End If
    End Sub

    Private Sub LicenseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F2 hands over to the control and raises the form from 30 to 46 of its own height units.
        ' For example, with 13-pixel units the form grows from 390 to 598 pixels.
        If e.KeyCode = Keys.F2 Then
            CustomLicControl.F2Pressed(True)
            Me.Height = CInt(CurrentAutoScaleDimensions.Height * 46)
        End If
    End Sub

    Private Sub CloseButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton1.Click
        Me.Close()
    End Sub

End Class
End Namespace
