' Stand-in for the host measuring program's PCDInfo assembly, which is not on this machine.
' It only names the HKLM registry subkey of the running host version; the helpers append
' \\Licensing to it and read UseLMSLicensing and LmsLicenseServers there.
Public Class PCDInfo

    Public ReadOnly Property PCDRunningVersion_HKLMRegistrySubkey As String
        Get
            Return "SOFTWARE\AlveRio\Host"
        End Get
    End Property

End Class
