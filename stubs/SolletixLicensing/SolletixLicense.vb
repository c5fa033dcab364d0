' Stand-in for the vendor's licensing library SolletixLicensing.dll, which is not on this machine.
' No dongle is attached and the licence server refuses every request, so no option is ever
' licensed. Product and option type arrive as the helpers' enums, passed as Integer.
Public Class SolletixLicense

    Private Const PCDMIS As Integer = 1

    ' Numbered as the helpers' OptionType: NONE = 0, STANDALONE_OPTION = 1, DCT = 2 ...
    Private Shared ReadOnly OptionTypeNames As String() =
        {"NONE", "STANDALONE_OPTION", "DCT", "DCI", "ONLINE_INTERFACE", "LASER_PROBE", "VISION_PROBE"}

    ' The options of PCDMIS that the helpers ask for by name, by option type.
    Private Shared ReadOnly KnownOptions As New Dictionary(Of Integer, String) From {
        {1, "MTA Converter"},
        {2, "BMW Translator"}}

    Public Shared Sub Init(useLms As Boolean, server As String)
        If useLms Then
            Trace.WriteLine("SolletixLicense.Init: licence server " & server)
        Else
            Trace.WriteLine("SolletixLicense.Init: dongle")
        End If
    End Sub

    Public Shared Function GetOptions(product As Integer, optionType As Integer, options As List(Of LicenseOption)) As Boolean
        If product = PCDMIS AndAlso KnownOptions.ContainsKey(optionType) Then
            options.Add(New LicenseOption(KnownOptions(optionType), GetOptionTypeName(optionType)))
        End If
        Trace.WriteLine("SolletixLicense.GetOptions " & product & ", " & optionType & ": " & options.Count & " option(s), none licensed")
        Return True
    End Function

    Public Shared Function GetOptionTypeName(optionType As Integer) As String
        If optionType < 0 OrElse optionType >= OptionTypeNames.Length Then Return String.Empty
        Return OptionTypeNames(optionType)
    End Function

    Public Shared Function ModuleIsLicensed(moduleId As Integer, subModule As Integer) As Boolean
        Trace.WriteLine("SolletixLicense.ModuleIsLicensed " & moduleId & ", " & subModule & ": refused")
        Return False
    End Function

End Class

Public Class LicenseOption

    Public Sub New(name As String, typeName As String)
        OptionName = name
        OptionTypeName = typeName
    End Sub

    ' Neither the dongle nor the licence server grants anything here.
    Public ReadOnly Property isLicensed As Boolean

    Public ReadOnly Property OptionName As String

    Public ReadOnly Property OptionTypeName As String

End Class
