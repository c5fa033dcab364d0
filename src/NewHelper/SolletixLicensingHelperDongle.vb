' Answers whether particular licensed options are present by loading SolletixLicensing.dll at run
' time from the folder of this assembly and calling its SolletixLicense type through reflection.
' LoadAssembly loads and keeps the assembly, and the two type getters find SolletixLicense and
' LicenseOption in it. The check functions run the static Init through Init or InitHasp before
' asking GetOptions for options, and each returned option object is wrapped in a
' LicenseOptionHelper whose properties are read late-bound. Init takes its license-server settings
' from ConfiguratorLogic, which reads the 32-bit HKLM registry view. The helper's methods catch
' their failures and show them in a message box, so callers get False or Nothing rather than an
' exception.
Option Explicit On
Option Strict On
Imports System.Windows

Namespace NewHelper


    ''' <summary>
    ''' Instance state is only the loaded assembly and two cached Type objects. The shared checks
    ''' reach that state through Default, or through SolletixLicensingHelper.Dongle in the dongle
    ''' check.
    ''' </summary>
    Public Class SolletixLicensingHelperDongle

#Region "External dll functions"

        Const MAX_PATH As Integer = 260

        <Runtime.InteropServices.DllImportAttribute("pcdutilities.dll", EntryPoint:="GetProductRegistryKey", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
        Public Shared Function GetProductRegistryKey(<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> regKey As String, size As UInt32) As Integer
        End Function

#End Region

#Region "Fields"

        ''' <summary>
        ''' Holds the flag the last Init call read from the registry. It stays False until Init
        ''' runs, and InitHasp never changes it.
        ''' </summary>
        Private Shared _bUseLMS As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Setting this by hand lasts only until the next Init, which overwrites it with the
        ''' registry value.
        ''' </summary>
        Public Shared Property bUseLMS As Boolean
            Get
                Return _bUseLMS
            End Get
            Set(value As Boolean)
                _bUseLMS = value
            End Set
        End Property

#End Region

#Region "Shared Members"

        ''' <summary>
        ''' Returns True only when the standalone options contain a licensed entry named exactly
        ''' "MTA Converter". Init runs on every call, so the registry settings are read again and
        ''' the library's Init is invoked again each time. Any exception is shown in a message box
        ''' and gives False.
        ''' </summary>
        Public Shared Function IsMTAConverterLizensePresent() As Boolean
            Dim bRet As Boolean = False

            Try

                Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")

                [Default].Init()

                Dim licOptions As New List(Of LicenseOptionHelper)
                ' When GetOptions fails it leaves licOptions as the empty list created above, so
                ' the search below finds nothing and the function returns False.
                [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, licOptions)

                Dim licOptMTA As LicenseOptionHelper = Nothing
                Dim curLicOpt As LicenseOptionHelper = Nothing

                'show all licensed options
                Trace.WriteLine("Licensed Options are:")
                Dim licOptionsList As New List(Of LicenseOptionHelper)
                ' Each isLicensed read is a late-bound property call on the library object, so
                ' this filter queries the library once per option.
                For Each curLicOpt In licOptions
                    If curLicOpt.isLicensed Then
                        licOptionsList.Add(curLicOpt)
                    End If
                Next
                For Each curLicOpt In licOptionsList
                    Trace.WriteLine(curLicOpt.OptionName)
                Next

                'search MTA_License
                For Each curLicOpt In licOptionsList

                    ' String.Equals with two strings compares ordinally, so the match is exact and
                    ' case-sensitive: "mta converter", or a trailing space, would not match. Only
                    ' the first match is used.
                    If String.Equals(curLicOpt.OptionName, "MTA Converter") Then
                        licOptMTA = curLicOpt
                        Dim index As Integer = licOptionsList.IndexOf(licOptMTA)
                        If licOptMTA IsNot Nothing Then
                            Trace.WriteLine(curLicOpt.OptionName & ", IsLicensed = " & CStr(curLicOpt.isLicensed))
                            Exit For
                        End If
                        Exit For
                    End If
                Next

                ' licOptMTA can only come from the already filtered list, but isLicensed is read
                ' again here through reflection. When no entry matched, licOptMTA is Nothing and
                ' the trace line is written instead.
                If licOptMTA IsNot Nothing AndAlso ((licOptMTA.isLicensed) AndAlso (licOptMTA.isLicensed = True)) Then
                    bRet = True
                Else
                    Trace.WriteLine("MTA_License was not found")
                End If

            Catch ex As Exception
                ' After the message box the function falls through and returns the initial False.
                MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsMTAConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return bRet

        End Function

        ''' <summary>
        ''' Checks directly on the dongle for licensed functions
        ''' </summary>
        Public Shared Function IsMTAConverterLizensePresentOnDongle() As Boolean
            ' Uses the same filtering and name search as IsMTAConverterLizensePresent, but the
            ' options come from SolletixLicensingHelper.Dongle after its InitHasp.
            Dim bRet As Boolean = False

            Try

                Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")

                ' This path uses SolletixLicensingHelper.Dongle with InitHasp, so no license
                ' server setting is read from the registry.
                SolletixLicensingHelper.Dongle.InitHasp()

                Dim licOptions As New List(Of LicenseOptionHelper)
                SolletixLicensingHelper.Dongle.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, licOptions)

                Dim licOptMTA As LicenseOptionHelper = Nothing
                Dim curLicOpt As LicenseOptionHelper = Nothing

                'show all licensed options
                Trace.WriteLine("Licensed Options are:")
                Dim licOptionsList As New List(Of LicenseOptionHelper)
                For Each curLicOpt In licOptions
                    If curLicOpt.isLicensed Then
                        licOptionsList.Add(curLicOpt)
                    End If
                Next
                For Each curLicOpt In licOptionsList
                    Trace.WriteLine(curLicOpt.OptionName)
                Next

                'search MTA_License
                For Each curLicOpt In licOptionsList

                    If String.Equals(curLicOpt.OptionName, "MTA Converter") Then
                        licOptMTA = curLicOpt
                        Dim index As Integer = licOptionsList.IndexOf(licOptMTA)
                        If licOptMTA IsNot Nothing Then
                            Trace.WriteLine(curLicOpt.OptionName & ", IsLicensed = " & CStr(curLicOpt.isLicensed))
                            Exit For
                        End If
                        Exit For
                    End If
                Next


                licOptMTA = Nothing

                If licOptMTA IsNot Nothing AndAlso ((licOptMTA.isLicensed) AndAlso (licOptMTA.isLicensed = True)) Then
                    bRet = True
                Else
                    Trace.WriteLine("MTA_License was not found")
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsLizensePresentOnDongle()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return bRet

        End Function

        ''' <summary>
        ''' Searches the DCT option list without filtering it first and tests isLicensed only on the
        ''' first entry whose name matches the literal. An unlicensed first match therefore gives
        ''' False, and a missing name also gives False, with no trace line.
        ''' </summary>
        Public Shared Function IsBMWConverterLizensePresent() As Boolean
            Dim bRet As Boolean = False

            Try
                SolletixLicensingHelper.Default.Init()

                Dim licOptions As New List(Of LicenseOptionHelper)
                SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.DCT, licOptions)

                Dim licOptBMW As LicenseOptionHelper = Nothing
                Dim licOpt As LicenseOptionHelper = Nothing

                For Each licOpt In licOptions

                    If String.Equals(licOpt.OptionName, "BMW Translator") Then
                        licOptBMW = licOpt
                        Dim index As Integer = licOptions.IndexOf(licOptBMW)
                        Exit For
                    End If
                Next

                If licOptBMW IsNot Nothing AndAlso licOptBMW.isLicensed Then
                    bRet = True
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsBMWConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return bRet

        End Function

#End Region

#Region "Instance Members"

        ''' <summary>
        ''' Loaded once by LoadAssembly and kept for the life of the instance. Nothing means either
        ''' that no load has happened yet or that SolletixLicensing.dll was not found.
        ''' </summary>
        Private _solletixLicensingAss As Reflection.Assembly = Nothing
        ''' <summary>
        ''' Cached SolletixLicense type. It stays Nothing while the lookup fails, so the lookup is
        ''' tried again on the next call.
        ''' </summary>
        Private _solletixLicensingType As Type = Nothing
        ''' <summary>
        ''' Result of the LicenseOption lookup made by GetSolletixLicensingoptionType.
        ''' </summary>
        Private _solletixLicensingOptionType As Type = Nothing

        ''' <summary>
        ''' Returns the library's LicenseOption type, which GetOptions uses as the element type of
        ''' the list it hands to the library. Returns Nothing when the assembly cannot be loaded or
        ''' has no such type.
        ''' </summary>
        Private Function GetSolletixLicensingoptionType() As Type

            Dim oRet As Type = Nothing

            Try

                Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType()")

                _solletixLicensingOptionType = Nothing

                If _solletixLicensingOptionType Is Nothing Then

                    If LoadAssembly() = False Then
                        oRet = Nothing

                        Return oRet

                    End If

                    If _solletixLicensingAss IsNot Nothing Then
                        Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingAss IsNot Nothing")

                        ' Assembly.GetType with only a name returns Nothing instead of throwing
                        ' when the type is absent.
                        _solletixLicensingOptionType = _solletixLicensingAss.GetType("SolletixLicensing.LicenseOption")

                        If _solletixLicensingOptionType Is Nothing Then
                            Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingOptionType Is Nothing")

                        End If
                    End If

                End If

                oRet = _solletixLicensingOptionType

            Catch ex As Exception
                MessageBox.Show(ex.Message, "GetSolletixLicensingoptionType", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End Try

            Return oRet

        End Function

        ''' <summary>
        ''' Returns the cached SolletixLicense type, loading the assembly on first use. When the DLL
        ''' is missing, LoadAssembly still returns True, so the check on _solletixLicensingAss is
        ''' what stops the lookup here.
        ''' </summary>
        Private Function GetSolletixLicensingType() As Type

            Dim oRet As Type = Nothing

            Try
                If _solletixLicensingType Is Nothing Then
                    If LoadAssembly() = False OrElse _solletixLicensingAss Is Nothing Then
                        oRet = Nothing

                        Return oRet

                    End If

                    _solletixLicensingType = _solletixLicensingAss.GetType("SolletixLicensing.SolletixLicense")

                End If

                oRet = _solletixLicensingType

            Catch ex As Exception
                MessageBox.Show(ex.Message, "GetSolletixLicensingType", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End Try

            Return oRet

        End Function

        ''' <summary>
        ''' Loads SolletixLicensing.dll from the folder that holds this assembly, at most once per
        ''' instance. Returns False only when this assembly has no file location or loading throws.
        ''' A missing DLL still returns True with the assembly left Nothing, so callers must also
        ''' check the types they get.
        ''' </summary>
        Private Function LoadAssembly() As Boolean
            Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly()")

            Dim bRet As Boolean = False

            Dim sAssToLoad As String = String.Empty
            Dim sExePath As String = String.Empty

            Try

                If _solletixLicensingAss Is Nothing Then

                    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss Is Nothing")

                    Dim sPath As String = System.Reflection.Assembly.GetAssembly(Me.GetType()).Location
                    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sPath: " & sPath)

                    ' Location is empty for an assembly loaded from bytes, and then there is no
                    ' folder to look in.
                    If String.IsNullOrEmpty(sPath) Then
                        bRet = False
                        Return bRet
                    End If

                    ' GetExecutingAssembly is the assembly holding this code, the same one found
                    ' through Me.GetType() above.
                    sExePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

                    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sExePath: " & sExePath)

                    sAssToLoad = sExePath & "\SolletixLicensing.dll"
                    If System.IO.File.Exists(sAssToLoad) Then
                        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() System.IO.File.Exists(sAssToLoad) : " & sAssToLoad)

                        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss = Assembly.LoadFile(sAssToLoad)")
                        Trace.Flush()

                        ' LoadFile loads exactly this path instead of searching the application's
                        ' probing paths.
                        _solletixLicensingAss = System.Reflection.Assembly.LoadFile(sAssToLoad)

                    End If
                End If

                ' This is also True when SolletixLicensing.dll is absent. _solletixLicensingAss
                ' then stays Nothing.
                bRet = True
                Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() LoadAssembly = True")
                Trace.Flush()
            Catch ex As Exception
                Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() Exception: " & ex.Message)
                Trace.Flush()
                ' sAssToLoad is still empty if the failure happened before the path was built.
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & sAssToLoad, "SolletixLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End Try


            Return bRet
        End Function

        ''' <summary>
        ''' Reads from the registry whether a license server is used and which one, stores the flag
        ''' in bUseLMS and passes both values to the library's static Init. Every failure ends at an
        ''' Exit Sub or in the message box, so callers cannot tell whether initialisation happened.
        ''' </summary>
        Public Sub Init()
            Try
                Trace.WriteLine("Class SolletixLicensingHelper - Init()")

                If LoadAssembly() = False Then
                    Exit Sub
                End If

                Dim solletixLicenseType = GetSolletixLicensingType()

                If solletixLicenseType Is Nothing Then
                    Exit Sub
                End If

                Trace.WriteLine(solletixLicenseType.Assembly.CodeBase)

                ' New Object(1) {} has two elements, indices 0 and 1, one for each of Init's two
                ' parameters.
                Dim args As Object() = New Object(1) {}

                Dim regKey As String = (New PCDInfoNS.PCDInfo()).PCDRunningVersion_HKLMRegistrySubkey
                Trace.WriteLine("regKey = " & regKey)

                ' Example: a UseLMSLicensing value of "1" makes this True, and the server string
                ' is read next. A value of "0", a missing value or a missing key gives False and
                ' leaves the server as Nothing.
                bUseLMS = ConfiguratorLogic.GetUseLMS(regKey)
                Trace.WriteLine("UseLMS = " & CStr(bUseLMS))
                args(0) = bUseLMS

                If bUseLMS = True Then
                    Dim lmsServer As String = ConfiguratorLogic.GetLicenseServer(regKey)
                    args(1) = lmsServer
                    Trace.WriteLine("lmsServer = " & lmsServer)

                Else
                    args(1) = Nothing
                End If

                ' Init is static on SolletixLicense and is called late-bound. The arguments are
                ' (useLMS As Boolean, server As String), and the server is Nothing when no license
                ' server is used.
                Call solletixLicenseType.InvokeMember("Init", Reflection.BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Init", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Calls the same static Init with useLMS False and server Nothing, since args(1) is never
        ''' set. It does not read the registry and does not change bUseLMS.
        ''' </summary>
        Public Sub InitHasp()
            Try
                Trace.WriteLine("Class SolletixLicensingHelper - InitHasp()")
                If LoadAssembly() = False Then
                    Exit Sub
                End If

                Dim solletixLicenseType = GetSolletixLicensingType()

                If solletixLicenseType Is Nothing Then
                    Exit Sub
                End If

                Trace.WriteLine(solletixLicenseType.Assembly.CodeBase)

                Dim args As Object() = New Object(1) {}
                args(0) = False

                Call solletixLicenseType.InvokeMember("Init", Reflection.BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "InitHasp", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Asks the library's static GetOptions to fill a List(Of LicenseOption) built at run time,
        ''' then wraps each element in a LicenseOptionHelper. lo is cleared and refilled only when
        ''' the library returns True. On False or on an exception, lo is left as it was and False is
        ''' returned.
        ''' </summary>
        Public Function GetOptions(pt As Product, ot As OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean

            Try
                If LoadAssembly() = False Then Return False

                Dim solletixLicenseType As Type = GetSolletixLicensingType()

                If solletixLicenseType Is Nothing Then
                    Return False
                End If


                Dim solletixLicenseOptionType As Type = GetSolletixLicensingoptionType()

                If solletixLicenseOptionType Is Nothing Then
                    Return False
                End If

                ' GetMethod by name throws AmbiguousMatchException if several overloads exist,
                ' which lands in the Catch and returns False.
                Dim mi As Reflection.MethodInfo = solletixLicenseType.GetMethod("GetOptions")

                If mi IsNot Nothing Then
                    ' The element type is known only at run time, so the generic list is built
                    ' with MakeGenericType and then used through the non-generic IList.
                    Dim nList As System.Collections.IList = TryCast(Activator.CreateInstance(GetType(List(Of)).MakeGenericType(solletixLicenseOptionType)), System.Collections.IList)

                    ' The list is passed in for the library to fill. CBool turns the returned
                    ' Object into the result, and a Nothing result converts to False.
                    If CBool(mi.Invoke(Nothing, New Object() {pt, ot, nList})) Then
                        lo.Clear() 'clear the list before filling it

                        For Each o In nList
                            lo.Add(New LicenseOptionHelper(o))
                        Next

                        Return True
                    End If
                End If

                Return False

            Catch ex As Exception
                MessageBox.Show(ex.Message, "GetOptions", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return False

            End Try

        End Function


        ''' <summary>
        ''' Returns the library's name for an option type, or Nothing when the assembly or type
        ''' cannot be reached. If there is no GetOptionTypeName method, GetMethod returns Nothing
        ''' and the Invoke throws a NullReferenceException, which the Catch turns into Nothing.
        ''' </summary>
        Public Function GetOptionTypeName(ot As OptionType) As String
            Try
                If LoadAssembly() = False Then
                    Return Nothing
                End If

                Dim solletixLicenseType As Type = GetSolletixLicensingType()

                If solletixLicenseType Is Nothing Then
                    Return Nothing
                End If

                Return DirectCast(solletixLicenseType.GetMethod("GetOptionTypeName").Invoke(Nothing, New Object() {ot}), String)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "GetOptionTypeName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return Nothing
            End Try

        End Function

#End Region


        ''' <summary>
        ''' Created on the first access to Default and shared by the shared checks, so the loaded
        ''' assembly and the cached types are reused across calls.
        ''' </summary>
        Private Shared _default As SolletixLicensingHelperDongle = Nothing

        ''' <summary>
        ''' Returns the default <seealso cref="SolletixLicensingHelperDongle"/> object
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As SolletixLicensingHelperDongle
            Get
                If _default Is Nothing Then _default = New SolletixLicensingHelperDongle
                Return _default
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Wraps one LicenseOption object from the late-loaded library so callers can read it without a
    ''' compile-time reference. Every property read is a reflection call on the wrapped object.
    ''' </summary>
    Public Class LicenseOptionHelper


#Region "Constructors"

        ''' <summary>
        ''' Any object is accepted here. Its members are only looked up when a property is read, so
        ''' an object without them fails at that point with an exception that reaches the caller.
        ''' </summary>
        Public Sub New(licenseOption As Object)
            _licenseOption = licenseOption

        End Sub


#End Region

#Region "Fields"
        Private _licenseOption As Object = Nothing
#End Region

#Region "Properties"

        Public ReadOnly Property isLicensed() As Boolean
            Get

                If _licenseOption Is Nothing Then
                    Return False
                Else
                    ' CBool converts the returned Object. A wrapper around Nothing returns False
                    ' without calling the library.
                    Return CBool(_licenseOption.[GetType]().InvokeMember("isLicensed", Reflection.BindingFlags.GetProperty, Nothing, _licenseOption, Nothing))

                End If
            End Get
        End Property

        Public ReadOnly Property OptionName() As String
            Get
                If _licenseOption Is Nothing Then
                    Return Nothing
                Else

                    ' DirectCast needs the property to return a String or Nothing; any other type
                    ' throws an InvalidCastException.
                    Return DirectCast(_licenseOption.[GetType]().InvokeMember("OptionName", Reflection.BindingFlags.GetProperty, Nothing, _licenseOption, Nothing), String)

                End If
            End Get
        End Property

#End Region


    End Class

    ''' <summary>
    ''' Reads the license-server settings that Init needs from the Licensing subkey under the given
    ''' HKLM path.
    ''' </summary>
    Public Class ConfiguratorLogic

#Region "Hidden Methods"

        ''' <summary>
        ''' Returns True when the UseLMSLicensing value parses as a non-zero integer. Example: "1"
        ''' or "2" gives True, "0" gives False, and "true" fails TryParse and gives False. A missing
        ''' value makes GetValue return Nothing, so ToString throws; the bare Catch turns that, a
        ''' missing key or any access error into False.
        ''' </summary>
        Public Shared Function GetUseLMS(regKey As String) As Boolean

            Dim bRet As Boolean = False

            Try

                Dim regString As String
                regString = regKey
                regString += "\\Licensing"

                ' Registry32 opens the 32-bit view, so on 64-bit Windows the key is read from the
                ' WOW6432Node area rather than the native 64-bit one.
                Dim oBaseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                Dim serversKey As Microsoft.Win32.RegistryKey = oBaseKey.OpenSubKey(regString, False) 'false -> read access only

                If serversKey Is Nothing = False Then
                    Dim UseLMSLicensing As String = serversKey.GetValue("UseLMSLicensing").ToString()
                    Dim iUseLMSLicensing As Integer = 0
                    If Integer.TryParse(UseLMSLicensing, iUseLMSLicensing) Then
                        bRet = Convert.ToBoolean(iUseLMSLicensing)
                    End If

                End If

            Catch
                bRet = False
            End Try

            Return bRet

        End Function

        ''' <summary>
        ''' Returns the LmsLicenseServers value as stored, without parsing it, or String.Empty when
        ''' the key or value is missing or reading fails.
        ''' </summary>
        Public Shared Function GetLicenseServer(regKey As String) As String
            Dim sLicenseServer As String = String.Empty

            ' This line is outside the Try, so a Nothing regKey throws a NullReferenceException to
            ' the caller instead of returning String.Empty.
            Dim regPath As String = regKey.ToString() & "\\Licensing"
            Try
                Dim oBaseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                Dim serversKey As Microsoft.Win32.RegistryKey = oBaseKey.OpenSubKey(regPath, False) 'false -> read access only
                If serversKey Is Nothing = False Then
                    Dim LmsLicenseServers As String = serversKey.GetValue("LmsLicenseServers").ToString()
                    sLicenseServer = LmsLicenseServers
                End If
            Catch
                sLicenseServer = String.Empty
            End Try

            Return sLicenseServer

        End Function

#End Region

    End Class

End Namespace
