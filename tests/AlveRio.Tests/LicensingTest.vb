Imports System.IO

''' <summary>
''' Each test starts with no licence settings, in a registry folder of the tests' own, and sees
''' the helpers' Trace output and what they would have shown in a message box.
''' </summary>
Public MustInherit Class LicensingTest
    Implements IDisposable

    Protected Shared ReadOnly RegKey As String = New PCDInfoNS.PCDInfo().PCDRunningVersion_HKLMRegistrySubkey
    ' The same path as the helpers' ConfiguratorLogic, so that Mono serves both from one key.
    Private Shared ReadOnly LicensingKey As String = RegKey & "\\Licensing"
    Private ReadOnly _trace As New StringWriter()
    Private ReadOnly _listener As New TextWriterTraceListener(_trace)
    Private ReadOnly _errors As New StringWriter()

    Protected Sub New()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(LicensingKey)
            key.DeleteValue("UseLMSLicensing", False)
            key.DeleteValue("LmsLicenseServers", False)
        End Using
        Trace.Listeners.Add(_listener)
        Console.SetError(_errors)
    End Sub

    Protected Shared Sub WriteSettings(useLms As String, server As String)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(LicensingKey)
            If useLms IsNot Nothing Then key.SetValue("UseLMSLicensing", useLms)
            If server IsNot Nothing Then key.SetValue("LmsLicenseServers", server)
        End Using
    End Sub

    Protected ReadOnly Property TraceText As String
        Get
            Return _trace.ToString()
        End Get
    End Property

    ''' <summary>The library's Init calls, in order, as the stand-in traced them.</summary>
    Protected ReadOnly Property InitCalls As String()
        Get
            Return TraceText.Split({Environment.NewLine}, StringSplitOptions.None).
                Where(Function(l) l.StartsWith("SolletixLicense.Init")).ToArray()
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Trace.Listeners.Remove(_listener)
        Console.SetError(New StreamWriter(Console.OpenStandardError()) With {.AutoFlush = True})
        Assert.Equal("", _errors.ToString())
    End Sub

End Class
