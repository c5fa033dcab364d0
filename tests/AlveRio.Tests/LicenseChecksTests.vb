''' <summary>
''' Checks that every licence check of the helpers answers False while the licensing library grants
''' nothing. The traced Init, GetOptions and ModuleIsLicensed calls show which source each check
''' asked, and in what order. Without WriteSettings, the settings stay cleared and only the dongle
''' is asked. One test hides the library file to see the checks fail without showing an error.
''' </summary>
Public Class LicenseChecksTests
    Inherits LicensingTest

    <Fact>
    Public Sub MTAConverter_SearchesServerThenDongle_AndIsNotLicensed()
        ' UseLMSLicensing "1" plus a server name makes the helper ask the licence server first.
        WriteSettings("1", "localhost")
        ' Captured so the test can show that the check replaces the shared Default helper.
        Dim before As SolletixLicensingHelper = SolletixLicensingHelper.Default

        Assert.False(SolletixLicensingHelper.IsMTAConverterLizensePresent("MTA Converter"))

        ' Server first, then dongle: nothing on the server is licensed, so the helper falls back,
        ' and bUseLMS ends False.
        Assert.Equal({"SolletixLicense.Init: licence server localhost", "SolletixLicense.Init: dongle"}, InitCalls)
        Assert.Contains("SolletixLicense.GetOptions 1, 1: 1 option(s), none licensed", TraceText)
        Assert.DoesNotContain("was found on LMS Server", TraceText)
        Assert.Contains("MTA_License was not found", TraceText)
        Assert.False(SolletixLicensingHelper.bUseLMS)
        Assert.NotSame(before, SolletixLicensingHelper.Default)
    End Sub

    <Fact>
    Public Sub LicenseOnDongle_AsksTheDongleOnly()
        WriteSettings("1", "localhost")

        Assert.False(SolletixLicensingHelper.IsLizensePresentOnDongle("MTA Converter"))

        Assert.Equal({"SolletixLicense.Init: dongle"}, InitCalls)
        Assert.Contains("MTA Converter was not found", TraceText)
    End Sub

    <Fact>
    Public Sub WithoutTheLibrary_ChecksAnswerFalse_AndShowNoError()
        ' The library is looked up beside the helper assembly, and the Finally block moves it back
        ' so later tests find it.
        Dim library As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SolletixLicensingHelper).Assembly.Location), "SolletixLicensing.dll")
        IO.File.Move(library, library & ".absent")
        Try
            Assert.False(SolletixLicensingHelper.IsLizensePresentOnDongle("MTA Converter"))
            Assert.False(NewHelper.SolletixLicensingHelper.IsMTAConverterLizensePresent())
        Finally
            IO.File.Move(library & ".absent", library)
        End Try
        ' Dispose checks that no message box was shown.
    End Sub

    <Fact>
    Public Sub BMWConverter_IsListedAmongDCTOptions_ButNotLicensed()
        Assert.False(SolletixLicensingHelper.IsBMWConverterLizensePresent())

        ' No settings were written, so only the dongle is asked.
        Assert.Equal({"SolletixLicense.Init: dongle"}, InitCalls)
        Assert.Contains("SolletixLicense.GetOptions 1, 2: 1 option(s), none licensed", TraceText)
    End Sub

    <Fact>
    Public Sub DMISConverter_AsksModuleIsLicensed()
        Assert.False(SolletixLicensingHelper.IsDMISConverterLicensePresent())

        Assert.Contains("SolletixLicense.ModuleIsLicensed 139, 0: refused", TraceText)
    End Sub

    <Fact>
    Public Sub OtherHelpers_ReachTheLibrary_AndAnswerFalse()
        WriteSettings("1", "localhost")
        Const Server As String = "SolletixLicense.Init: licence server localhost"
        Const Dongle As String = "SolletixLicense.Init: dongle"

        SolletixLicensingHelperDongle.Default.Init()
        NewHelper.SolletixLicensingHelper.Default.Init()
        NewHelper.SolletixLicensingHelperDongle.Default.Init()
        ' NewHelper's dongle-named helper also inits against the server, while the old dongle
        ' helper ignores the server settings.
        Assert.Equal({Dongle, Server, Server}, InitCalls)

        Assert.False(SolletixLicensingHelperDongle.IsMTAConverterLizensePresent())
        Assert.False(SolletixLicensingHelperDongle.IsBMWConverterLizensePresent())
        Assert.False(NewHelper.SolletixLicensingHelper.IsMTAConverterLizensePresent())
        Assert.False(NewHelper.SolletixLicensingHelper.IsBMWConverterLizensePresent())
        Assert.False(NewHelper.SolletixLicensingHelperDongle.IsMTAConverterLizensePresent())
        Assert.False(NewHelper.SolletixLicensingHelperDongle.IsBMWConverterLizensePresent())
        ' The six checks add seven Init calls after the three explicit ones, so the checks init
        ' the library themselves rather than reuse the earlier Init.
        Assert.Equal({Dongle, Server, Server, Dongle, Server, Server, Dongle, Server, Server, Server}, InitCalls)
    End Sub

End Class
