' Declares a COM-visible contract for a licensing component. Callers pass a product, a server
' address and an update-check interval to Init or InitWithAuthProxy. They then read the outcome
' and license details from read-only properties, and set the timeout and pass values through
' write-only ones.
Imports System.Runtime.InteropServices

Namespace PWLicenseManager_Lib.PWLicenseManager2
    <ComVisible(True)>
    <Guid("CD1FE2EC-31AA-41be-B328-B21E99114E3F")>
    Public Interface IPWLicenseManager2
        Sub Init(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, _
                 Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False)
        ''' <summary>
        ''' Differs from Init by taking proxy credentials plus an optional proxy host and port, both
        ''' defaulting to empty strings.
        ''' </summary>
        Sub InitWithAuthProxy(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, _
                              sAuthUsername As String, sAuthPassword As String, _
                              Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False, Optional sProxyHost As String = "", Optional sProxyPort As String = "")
        ReadOnly Property LicenseIsValid As Boolean
        ReadOnly Property LicenseReturnSuccessful As Boolean
        ReadOnly Property ReasonForFail As String
        ReadOnly Property LicenseExpiresDate As String
        ReadOnly Property SolidWorksSerial As String
        ReadOnly Property LicensesInUse As String
        ReadOnly Property LicensesOverall As String
        ReadOnly Property DefaultProxyHost As String
        ReadOnly Property DefaultProxyPort As String
        WriteOnly Property RequestTimeoutInMS As Integer
        WriteOnly Property AccessPass As String
    End Interface
End Namespace
