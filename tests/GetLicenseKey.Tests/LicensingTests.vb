''' <summary>
''' These tests cover the refusal paths of ZoneDial_Licensing: a missing license.dat, a license.dat
''' whose content is not a license, and an evaluation end date that has passed. The first two tests
''' share the license file in the working folder. Only LicenseThatIsNoLicenseIsRefused creates that
''' file, and it must be gone again whenever MissingLicenseIsRefused runs.
''' </summary>
Public Class LicensingTests
    ' Where LicenseStatus opens license.dat: on Linux one file name in the working folder.
    Private Const LicenseFile As String = "c:\\program files\\contoso\\zonedial.net\\license.dat"

    <Fact>
    Public Sub MissingLicenseIsRefused()
        Dim licensing As New ZoneDial_Licensing()
        Dim status As String = ""
        Assert.False(licensing.isLicenseValid(ZoneDial_Licensing.MODULE_RUNTIME_INDEX, status))
        Assert.Equal("License.dat could not be found", status)
        ' Resetting status means the second assertion proves that checkLicense writes the message
        ' itself rather than passing on the first call's text.
        status = ""
        Assert.False(licensing.checkLicense(ZoneDial_Licensing.VERBOSE_MODE, ZoneDial_Licensing.MODULE_RUNTIME_INDEX, status))
        Assert.Equal("License.dat could not be found", status)
    End Sub

    <Fact>
    Public Sub LicenseThatIsNoLicenseIsRefused()
        File.WriteAllText(LicenseFile, "plain")
        Try
            Dim status As String = ""
            Assert.False(New ZoneDial_Licensing().checkLicense(ZoneDial_Licensing.VERBOSE_MODE, ZoneDial_Licensing.MODULE_RUNTIME_INDEX, status))
            Assert.Equal("License is not valid, please contact your service provider", status)
        Finally
            ' Deleting the file in Finally keeps it out of MissingLicenseIsRefused, which needs
            ' the folder without it, even when an assertion fails.
            File.Delete(LicenseFile)
        End Try
    End Sub

    <Fact>
    Public Sub EvalPeriodWithPastEndDateHasExpired()
        Dim status As String = ""
        Assert.False(New ZoneDial_Licensing().checkEvalPeriod(ZoneDial_Licensing.VERBOSE_MODE, "01/31/2000", status))
        Assert.Equal("Evaluation period expired", status)
    End Sub

End Class
