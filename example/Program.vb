' The library's short example: prints what the helpers answer for the option named on the
' command line.
Module Program

    Sub Main(args As String())
        ' With no command-line argument, args(0) throws IndexOutOfRangeException and Main stops
        ' before printing anything.
        Dim name As String = args(0)
        Console.WriteLine("IsMTAConverterLizensePresent: " & SolletixLicensingHelper.IsMTAConverterLizensePresent(name))
        Console.WriteLine("IsLizensePresentOnDongle: " & SolletixLicensingHelper.IsLizensePresentOnDongle(name))
        Console.WriteLine("IsBMWConverterLizensePresent: " & SolletixLicensingHelper.IsBMWConverterLizensePresent())
        Console.WriteLine("IsDMISConverterLicensePresent: " & SolletixLicensingHelper.IsDMISConverterLicensePresent())
        ' The list starts empty, so if nothing is added to it, the loop below prints no Option
        ' lines.
        Dim options As New List(Of LicenseOptionHelper)
        SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, options)
        For Each licenseOption As LicenseOptionHelper In options
            ' LicenseOptionHelper.ToString prints each entry as its OptionName followed by its
            ' OptionTypeName in parentheses.
            Console.WriteLine("Option: " & licenseOption.ToString())
        Next
        Console.WriteLine("GetOptionTypeName(DCT): " & SolletixLicensingHelper.Default.GetOptionTypeName(OptionType.DCT))
    End Sub

End Module
