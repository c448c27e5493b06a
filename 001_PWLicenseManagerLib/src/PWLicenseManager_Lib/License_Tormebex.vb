Namespace PWLicenseManager_Lib
    ''' <summary>
    ''' The access pass that the library's own callers hand on (the one LicenseControl.Initialize checks). It is no licence key.
    ''' </summary>
    Public Module License_Tormebex
        Public Const liLicenseKey As String = "ACCESS_PASS_PLACEHOLDER"
        Public Const MyServiceName As String = "PWLicenseManager"
    End Module
End Namespace
