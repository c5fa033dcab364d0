''' <summary>
''' Checks how the old and NewHelper helpers read the licence settings from the registry and pass
''' the library's option lists and option type names through. Both registry values start deleted.
''' </summary>
Public Class OptionsAndSettingsTests
    Inherits LicensingTest

    ''' <summary>
    ''' Only "1" and "-1" turn server licensing on; "0", "yes" and an unwritten value all leave it
    ''' off.
    ''' </summary>
    <Theory>
    <InlineData("1", True)>
    <InlineData("-1", True)>
    <InlineData("0", False)>
    <InlineData("yes", False)>
    <InlineData(Nothing, False)>
    Public Sub Init_ReadsUseLMSLicensing(value As String, expected As Boolean)
        WriteSettings(value, Nothing)

        SolletixLicensingHelper.Default.Init()
        NewHelper.SolletixLicensingHelper.Default.Init()

        Assert.Equal(expected, SolletixLicensingHelper.bUseLMS)
        Assert.Equal(expected, NewHelper.SolletixLicensingHelper.bUseLMS)
    End Sub

    <Fact>
    Public Sub GetLicenseServer_GivesTheServerName_OrEmpty()
        Assert.Equal("", ConfiguratorLogic.GetLicenseServer(RegKey))
        ' A Nothing subkey gives NullReferenceException, not an empty name.
        Assert.Throws(Of NullReferenceException)(Function() ConfiguratorLogic.GetLicenseServer(Nothing))

        WriteSettings(Nothing, "localhost")
        Assert.Equal("localhost", ConfiguratorLogic.GetLicenseServer(RegKey))
        Assert.Equal("localhost", NewHelper.ConfiguratorLogic.GetLicenseServer(RegKey))
    End Sub

    <Fact>
    Public Sub GetOptions_ReplacesTheCallersList()
        ' The placeholder entry must vanish: GetOptions replaces the list's contents rather than
        ' appending.
        Dim options As New List(Of LicenseOptionHelper) From {New LicenseOptionHelper(Nothing)}

        Assert.True(SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, options))

        Assert.Equal({"MTA Converter (STANDALONE_OPTION)"}, options.Select(Function(o) o.ToString()))

        Dim newOptions As New List(Of NewHelper.LicenseOptionHelper) From {New NewHelper.LicenseOptionHelper(Nothing)}
        Assert.True(NewHelper.SolletixLicensingHelper.Default.GetOptions(NewHelper.Product.PCDMIS, NewHelper.OptionType.DCT, newOptions))
        Assert.Equal({"BMW Translator"}, newOptions.Select(Function(o) o.OptionName))
    End Sub

    <Fact>
    Public Sub GetOptionTypeName_GivesTheTypesName()
        ' Enum values are passed as numbers and named from the library's table, so OptionType
        ' numbering must match it: DCT is 2, VISION_PROBE 6.
        Assert.Equal("DCT", SolletixLicensingHelper.Default.GetOptionTypeName(OptionType.DCT))
        Assert.Equal("DCI", SolletixLicensingHelperDongle.Default.GetOptionTypeName(OptionType.DCI))
        Assert.Equal("VISION_PROBE", NewHelper.SolletixLicensingHelper.Default.GetOptionTypeName(NewHelper.OptionType.VISION_PROBE))
        Assert.Equal("STANDALONE_OPTION", NewHelper.SolletixLicensingHelperDongle.Default.GetOptionTypeName(NewHelper.OptionType.STANDALONE_OPTION))
    End Sub

End Class
