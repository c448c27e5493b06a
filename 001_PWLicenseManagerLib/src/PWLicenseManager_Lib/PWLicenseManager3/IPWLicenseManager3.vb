' Extends the earlier licensing contract under a new COM identity. It adds activation through a
' form or silently, a silent license return, a local license check per product, and an error text
' property.
Imports System.Runtime.InteropServices

Namespace PWLicenseManager_Lib.PWLicenseManager3
    <ComVisible(True)>
    <Guid("3A77A522-304A-4a59-B724-796CF85375DD")>
    Public Interface IPWLicenseManager3
        Inherits PWLicenseManager2.IPWLicenseManager2

        ReadOnly Property ProxyDetailsStored As Boolean

        WriteOnly Property AccessPass2 As String

        ''' <summary>
        ''' IN_lHWND defaults to Nothing, which for a Long is 0.
        ''' </summary>
        Sub LicenseActivateForm(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, _
                                    IN_iTimeout As Integer, IN_sVersion As String, IN_sHelpPDFpath As String, IN_bActivateOnInit As Boolean, Optional IN_lHWND As Long = Nothing)
        Sub LicenseActivateSilent(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, _
                                    IN_iTimeout As Integer, IN_sVersion As String)

        Function LicenseReturnSilent(IN_sServerIP As String, IN_sProduct As String, IN_sInfo As String, IN_bEnglishErrors As Boolean, IN_iReqTimeoutinMS As Integer) As Boolean

        Function CheckLocalLicenseExistsAndValid(sProduct As String) As Boolean

        ReadOnly Property ErrorText As String

    End Interface
End Namespace
