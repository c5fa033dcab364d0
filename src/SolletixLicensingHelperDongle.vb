' Loads a licensing library at run time and reads its license options through reflection.
' LoadAssembly puts SolletixLicensing.dll, found in the same folder as this helper, into a field.
' GetSolletixLicensingType and GetSolletixLicensingoptionType then look up the library's license
' and option types by full name. GetOptions calls the library's GetOptions and wraps each returned
' object in a LicenseOptionHelper, whose properties read the object late-bound. The shared check
' functions call Init or InitHasp on the lazily built Default instance before GetOptions, then
' search the wrapped options by name. ConfiguratorLogic separately reads licensing settings from
' the 32-bit registry view.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Microsoft.Win32

''' <summary>
''' The values run from 0 to 7, and NUM_TYPES (7) equals the number of members declared before it.
''' </summary>
Public Enum OptionType
    NONE = 0
    STANDALONE_OPTION
    DCT
    DCI
    ONLINE_INTERFACE
    LASER_PROBE
    VISION_PROBE
    NUM_TYPES
End Enum

''' <summary>
''' NUM_PRODUCTS (9) equals the number of members declared before it, since numbering starts at NONE
''' = 0.
''' </summary>
Public Enum Product
    NONE = 0
    PCDMIS
    PLANNER
    RESHAPER
    BLADE
    GEAR
    EDM
    STI
    DATAPAGE_PLUS
    NCGAGE
    NUM_PRODUCTS
End Enum

''' <summary>
''' Holds per instance the loaded assembly and the types found in it. The shared functions all work
''' through the one Default instance, so the assembly is located and loaded once per process.
''' </summary>
Public Class SolletixLicensingHelperDongle
    Private Const MAX_PATH = 260

    ' Produkt-Key aus der Registry ermitteln
    <DllImport("pcdutilities.dll", EntryPoint:="GetProductRegistryKey", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetProductRegistryKey(<MarshalAs(UnmanagedType.LPTStr)> ByVal regKey As String, ByVal size As UInteger) As Integer
    End Function

    ''' <summary>
    ''' Built on the first read and reused afterwards, so the assembly and the type cached in its
    ''' fields are shared by every shared check.
    ''' </summary>
    Shared ReadOnly Property [Default] As SolletixLicensingHelperDongle
        Get
            ' Damit greif ich (eifrig) auf die Instanz zu
            ' Siehe auch: http://msdn.microsoft.com/en-us/library/ms173705.aspx
            If _default Is Nothing Then
                _default = New SolletixLicensingHelperDongle()
            End If
            Return _default
        End Get
    End Property

    Shared Property bUseLMS As Boolean

    ''' <summary>
    ''' Set only by LoadAssembly. It stays Nothing when the DLL file is not found, and the type
    ''' lookups then return Nothing.
    ''' </summary>
    Private _solletixLicensingAss As System.Reflection.Assembly = Nothing
    ''' <summary>
    ''' Filled once by GetSolletixLicensingType and reused while it is non-Nothing.
    ''' </summary>
    Private _solletixLicensingType As Type = Nothing
    ''' <summary>
    ''' Cleared and looked up again on every call to GetSolletixLicensingoptionType, so it never
    ''' serves as a cache between calls.
    ''' </summary>
    Private _solletixLicensingOptionType As Type = Nothing

    Private Shared _default As SolletixLicensingHelperDongle = Nothing

    Public Shared Function IsDMISConverterLicensePresent() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Soll sehen ob die Lizenz für PCDMIS MTA Converter auf dem Dongle vorhanden ist. Diese soll nur als Flagge verwendet werden.
    ''' Nicht zuverlässig. Für diesbezügliche Änderungen im Quellcode suchen nach "Irgendwie vergessen"...
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsMTAConverterLizensePresent() As Boolean
        ' Initialises through Init and fetches the standalone options of the first product. It
        ' keeps only the licensed entries and traces their names, then takes the first entry whose
        ' name matches. Any exception is shown in a message box, not rethrown, and the result
        ' stays False.
        Dim bIsPresent As Boolean = False
        Try
            Diagnostics.Trace.WriteLine("IsMTAConverterLizensePresent()")
            [Default].Init()
            Dim li As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, li)
            Dim myLic As LicenseOptionHelper = Nothing
            Dim liCurr As LicenseOptionHelper = Nothing
            Dim sProductName = "MTA Converter"

            Diagnostics.Trace.WriteLine("IsMTAConverterLizensePresent() - Licensed Options are:")
            Dim liFiltered As New List(Of LicenseOptionHelper)
            For Each liCurr In li
                ' Each isLicensed read is a fresh reflection call on the wrapped library object.
                If liCurr.isLicensed Then
                    liFiltered.Add(liCurr)
                End If
            Next
            For Each liCurr In liFiltered
                Diagnostics.Trace.WriteLine(liCurr.OptionName)
            Next

            For Each liCurr In liFiltered
                ' String.Equals with two strings compares ordinally, so a name that differs only
                ' in letter case or by trailing spaces does not match.
                If String.Equals(liCurr.OptionName, sProductName) Then
                    myLic = liCurr
                    Dim i = liFiltered.IndexOf(myLic)
                    'Do something with myLic.
                    If myLic Is Nothing Then
                        Exit For
                    End If
                    Diagnostics.Trace.WriteLine(liCurr.OptionName & ", IsLicensed = " & liCurr.isLicensed)
                    Exit For
                End If
            Next

            ' Only licensed entries reach liFiltered, so a match is already licensed here. The
            ' isLicensed reads ask the library object again.
            If (Not myLic Is Nothing) AndAlso myLic.isLicensed AndAlso myLic.isLicensed Then
                Diagnostics.Trace.WriteLine("IsMTAConverterLizensePresent() - MTA_License was found")
                bIsPresent = True
            Else
                Diagnostics.Trace.WriteLine("IsMTAConverterLizensePresent() - MTA_License was not found")
            End If
        Catch ex As Exception
            ' The finally block below still traces after the message box closes, and False is
            ' returned.
            MessageBox.Show(ex.Message, "IsMTAConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Diagnostics.Trace.WriteLine("IsMTAConverterLizensePresent() - Finally")
        End Try
        Return bIsPresent
    End Function

    Public Shared Function IsMTAConverterLizensePresentOnDongle() As Boolean
        ' Follows the same steps as the check above, but initialises through InitHasp instead of
        ' Init and shows errors under its own caption.
        Dim bIsPresent As Boolean = False
        Try
            Diagnostics.Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")
            [Default].InitHasp()
            Dim li As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, li)
            Dim myLic As LicenseOptionHelper = Nothing
            Dim liCurr As LicenseOptionHelper = Nothing
            Dim sProductName = "MTA Converter"

            Diagnostics.Trace.WriteLine("Licensed Options are:")

            Dim liFiltered As New List(Of LicenseOptionHelper)
            For Each liCurr In li
                If liCurr.isLicensed Then
                    liFiltered.Add(liCurr)
                End If
            Next
            For Each liCurr In liFiltered
                Diagnostics.Trace.WriteLine(liCurr.OptionName)
            Next

            For Each liCurr In liFiltered
                If String.Equals(liCurr.OptionName, sProductName) Then
                    myLic = liCurr
                    Dim i = liFiltered.IndexOf(myLic)
                    'Do something with myLic.
                    If myLic Is Nothing Then
                        Exit For
                    End If
                    Diagnostics.Trace.WriteLine(liCurr.OptionName & ", IsLicensed = " & liCurr.isLicensed)
                    Exit For
                End If
            Next

            myLic = Nothing
            If (Not myLic Is Nothing) AndAlso myLic.isLicensed AndAlso myLic.isLicensed Then
                bIsPresent = True
            Else
                Diagnostics.Trace.WriteLine("MTA_License was not found")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsLizensePresentOnDongle()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bIsPresent
    End Function

    Public Shared Function IsBMWConverterLizensePresent() As Boolean
        ' Searches the DCT options in the unfiltered list and tests isLicensed only on the first
        ' entry whose name matches.
        Dim bIsPresent As Boolean = False
        Try
            SolletixLicensingHelper.Default.Init()
            Dim li As New List(Of LicenseOptionHelper)
            SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.DCT, li)
            Dim myLic As LicenseOptionHelper = Nothing
            Dim liCurr As LicenseOptionHelper = Nothing
            Dim sProductName = "BMW Translator"
            For Each liCurr In li
                If String.Equals(liCurr.OptionName, sProductName) Then
                    myLic = liCurr
                    Dim i = li.IndexOf(myLic)
                    'Do something with myLic.
                    Exit For
                End If
            Next
            If (Not myLic Is Nothing) AndAlso myLic.isLicensed Then
                bIsPresent = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsBMWConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bIsPresent
    End Function

    Private Function GetSolletixLicensingoptionType() As Type
        ' Assembly.GetType returns Nothing instead of throwing when the full name is absent. That
        ' case is traced and passed on as Nothing.
        Dim tType As Type = Nothing
        Try
            Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType()")
            _solletixLicensingOptionType = Nothing
            If _solletixLicensingOptionType Is Nothing Then
                If LoadAssembly() = False Then Return Nothing
                If _solletixLicensingAss IsNot Nothing Then
                    Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingAss IsNot Nothing")
                    _solletixLicensingOptionType = _solletixLicensingAss.GetType("SolletixLicensing.LicenseOption")
                    If _solletixLicensingOptionType Is Nothing Then
                        Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingOptionType Is Nothing")
                    End If
                End If
            End If
            tType = _solletixLicensingOptionType
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(GetSolletixLicensingoptionType), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return tType
    End Function

    Private Function GetSolletixLicensingType() As Type
        ' The type is cached only once the lookup succeeds. A failed lookup leaves the field
        ' Nothing, so the next call tries again.
        Dim tType As Type = Nothing
        Try
            If _solletixLicensingType Is Nothing Then
                If LoadAssembly() = False OrElse _solletixLicensingAss Is Nothing Then Return Nothing
                ' _solletixLicensingAss is Nothing when the DLL file was absent, because
                ' LoadAssembly still returns True. The line above then returns Nothing.
                _solletixLicensingType = _solletixLicensingAss.GetType("SolletixLicensing.SolletixLicense")
            End If
            tType = _solletixLicensingType
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(GetSolletixLicensingType), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return tType
    End Function

    ' Assembly laden
    ' http://en.csharp-online.net/CSharp_FAQ:_How_to_load_an_assembly_from_a_specific_path
    Private Function LoadAssembly() As Boolean
        ' False is returned only when this assembly's Location is empty, as for an assembly loaded
        ' from bytes, or when an exception is caught. In every other case the result is True.
        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly()")
        Dim bIsLoaded As Boolean = False
        Dim sAssToLoad As String = String.Empty
        Dim sPath As String = String.Empty
        Dim sExePath As String = String.Empty
        Try
            ' The field check makes repeated calls cheap, because the file is loaded at most once
            ' per instance.
            If _solletixLicensingAss Is Nothing Then
                Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss Is Nothing")
                sPath = Assembly.GetAssembly(Me.GetType).Location
                Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sPath: " & sPath)
                If String.IsNullOrEmpty(sPath) Then Return False
                ' The DLL is looked for beside the assembly that contains this code, not in the
                ' process's startup folder. For example, a helper at C:\App\Plugins\Helper.dll
                ' looks for C:\App\Plugins\SolletixLicensing.dll.
                sExePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
                Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sExePath: " & sExePath)
                sAssToLoad = sExePath & "\SolletixLicensing.dll"
                If IO.File.Exists(sAssToLoad) Then
                    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() System.IO.File.Exists(sAssToLoad) : " & sAssToLoad)
                    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss = Assembly.LoadFile(sAssToLoad)")
                    ' The trace is flushed before the load so that these lines reach their
                    ' listeners even if loading the file ends the process.
                    Trace.Flush()
                    _solletixLicensingAss = Assembly.LoadFile(sAssToLoad)
                End If
            End If
            bIsLoaded = True
            Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() LoadAssembly = True")
            Trace.Flush()
        Catch ex As Exception
            Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() Exception: " & ex.Message)
            Trace.Flush()
            ' The message shows the attempted path as well as the error text.
            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & sAssToLoad, "SolletixLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bIsLoaded
    End Function

    Public Sub New()
    End Sub

    Public Sub Init()
        ' Calls the library's static Init with the arguments False and Nothing. The invoke target
        ' is Nothing because the member is static. bSucceeded is boxed into a new array, so it
        ' stays False whatever Init does.
        Try
            Trace.WriteLine("Class SolletixLicensingHelper - Init()")
            If LoadAssembly() = False Then Return
            Dim tType As Type = GetSolletixLicensingType()
            If tType Is Nothing Then Return
            '================================================================
            'Dump all to help in case of problems
            '================================================================
            Trace.WriteLine(tType.Assembly.CodeBase)
            '================================================================
            Dim bSucceeded As Boolean = False
            tType.InvokeMember("Init",
                BindingFlags.InvokeMethod,
                Nothing,
                Nothing,
                New Object() {bSucceeded, Nothing})
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(Init), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Public Sub InitHasp()
        ' Makes the same static Init call as Init, but keeps the argument array in oArgs. Dim
        ' oArgs(1) gives two slots: index 0 holds False and index 1 stays Nothing. Nothing is read
        ' back from the array afterwards.
        Try
            Trace.WriteLine("Class SolletixLicensingHelper - InitHasp()")
            If LoadAssembly() = False Then Return

            Dim tType As Type = GetSolletixLicensingType()
            If tType Is Nothing Then Return
            Trace.WriteLine(tType.Assembly.CodeBase)
            Dim oArgs(1) As Object
            oArgs(0) = False
            tType.InvokeMember("Init",
                       BindingFlags.InvokeMethod,
                       Nothing,
                       Nothing,
                       oArgs)
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(InitHasp), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    Public Function GetOptions(ByVal pt As Product, ByVal ot As OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean
        ' The library fills a list typed with its own option class, which is known only at run
        ' time. A List(Of T) is therefore built by reflection and handed over as a non-generic
        ' IList.
        Try
            If LoadAssembly() = False Then Return False
            Dim tType As Type = GetSolletixLicensingType()
            If tType Is Nothing Then Return False
            Dim tLiOpType As Type = GetSolletixLicensingoptionType()
            If tLiOpType Is Nothing Then Return False
            Dim tmi As MethodInfo = tType.GetMethod("GetOptions")
            If tmi IsNot Nothing Then
                ' For example, when tLiOpType is the library's LicenseOption, this creates a
                ' List(Of LicenseOption). The cast to IList succeeds because List(Of T) implements
                ' IList.
                Dim liTyped As IList = TryCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(tLiOpType)), IList)
                ' lo is cleared only when the library reports success. On a False result or an
                ' exception, the caller's list keeps its earlier contents.
                If CBool(tmi.Invoke(Nothing, New Object() {pt, ot, liTyped})) Then
                    lo.Clear()
                    For Each tobj In liTyped
                        ' Each wrapper holds the library object itself and reads its properties
                        ' later by reflection.
                        lo.Add(New LicenseOptionHelper(tobj))
                    Next
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(GetOptions), MessageBoxButton.OK, MessageBoxImage.Warning)
            ' Errors are shown to the user and turned into False, so callers cannot tell a missing
            ' library apart from a failed query.
            Return False
        End Try

    End Function

    Public Function GetOptionTypeName(ByVal ot As OptionType) As String
        ' If the library has no GetOptionTypeName, GetMethod returns Nothing and the Invoke
        ' throws. The catch below then returns Nothing.
        Try
            If LoadAssembly() = False Then Return Nothing
            Dim tType As Type = GetSolletixLicensingType()
            If tType Is Nothing Then Return Nothing
            Return CStr(tType.GetMethod("GetOptionTypeName").Invoke(Nothing, New Object() {ot}))
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(GetOptionTypeName), MessageBoxButton.OK, MessageBoxImage.Warning)
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' Wraps one library option object. It caches nothing, so each property read queries the wrapped
''' object at that moment.
''' </summary>
Public Class LicenseOptionHelper
    Private _licenseOption As Object = Nothing
    Public Sub New(ByVal licenseOption As Object)
        _licenseOption = licenseOption
    End Sub
    Public ReadOnly Property isLicensed As Boolean
        Get
            ' A wrapper around Nothing reports not licensed, and the two string properties return
            ' Nothing.
            If _licenseOption Is Nothing Then Return False
            Return CBool(_licenseOption.GetType.InvokeMember("isLicensed",
                                            System.Reflection.BindingFlags.GetProperty,
                                            Nothing,
                                            _licenseOption,
                                            Nothing))
        End Get
    End Property
    Public ReadOnly Property OptionName As String
        Get
            If _licenseOption Is Nothing Then Return Nothing
            Return CStr(_licenseOption.GetType.InvokeMember("OptionName",
                                                 System.Reflection.BindingFlags.GetProperty,
                                                 Nothing,
                                                 _licenseOption,
                                                 Nothing))
        End Get
    End Property
    Public ReadOnly Property OptionTypeName As String
        Get
            If _licenseOption Is Nothing Then Return Nothing
            Return CStr(_licenseOption.GetType.InvokeMember("OptionTypeName",
                                                 System.Reflection.BindingFlags.GetProperty,
                                                 Nothing,
                                                 _licenseOption,
                                                 Nothing))
        End Get
    End Property
    Private _ProductName As String
    ''' <summary>
    ''' Unlike the properties above, this value is stored in the wrapper and is not read from the
    ''' library object.
    ''' </summary>
    Public Property ProductName As String
        Get
            Return _ProductName
        End Get
        Set(value As String)
            _ProductName = value
        End Set

    End Property

    Public Overrides Function ToString() As String
        ' For example, OptionName "Laser" with OptionTypeName "Probe" gives "Laser (Probe)". Each
        ' of the two properties is a separate reflection call.
        Return String.Format("{0} ({1})", OptionName, OptionTypeName)
    End Function
End Class

''' <summary>
''' Reads licensing settings under the given key's Licensing subkey in HKEY_LOCAL_MACHINE. Every
''' failure becomes a default value rather than an exception.
''' </summary>
Public Class ConfiguratorLogic

    Public Shared Function GetUseLMS(ByVal regKey As String) As Boolean
        Dim bUseLMS As Boolean = False
        Try
            Dim sRef As String = regKey
            ' Visual Basic strings have no escape sequences, so both backslash characters are
            ' appended to the key path as written.
            sRef = sRef & "\\Licensing"

            Dim regHklm As RegistryKey
            Dim registry_key As RegistryKey

            ' RegistryView.Registry32 selects the 32-bit view whatever the process bitness. On
            ' 64-bit Windows that is the redirected WOW6432Node part of the hive.
            regHklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32) ' Für 32 Bit OS
            'Open a subKey as read-only
            registry_key = regHklm.OpenSubKey(sRef, False)
            Trace.WriteLine(String.Format("{0} - {1}", NameOf(GetUseLMS), "Key : " & registry_key.Name))
            If registry_key IsNot Nothing Then
                Dim sUseLMSLicensing As String = registry_key.GetValue("UseLMSLicensing").ToString
                Trace.WriteLine(String.Format("{0} - {1}", NameOf(GetUseLMS), "UseLMSLicensing : " & sUseLMSLicensing))
                Dim iUseLMSLicensing As Integer = 0
                ' Only integer text is accepted, and any non-zero number means True. For example,
                ' "1" gives True, "0" gives False, and "yes" fails to parse, leaving False.
                If Integer.TryParse(sUseLMSLicensing, iUseLMSLicensing) Then
                    bUseLMS = Convert.ToBoolean(iUseLMSLicensing)
                    Trace.WriteLine(String.Format("{0} - {1}", NameOf(GetUseLMS), "Returns : " & bUseLMS))
                End If
            End If

        Catch
            ' Every exception yields False. This includes the case where GetValue returns Nothing
            ' for a missing value and ToString then throws.
            bUseLMS = False
        End Try
        Return bUseLMS
    End Function

    Public Shared Function GetLicenseServer(ByVal regKey As String) As String
        ' Returns the LmsLicenseServers value unchanged, or an empty string when the key is
        ' missing or reading fails.
        Dim sOut As String = String.Empty
        Dim sRef As String = regKey.ToString() & "\\Licensing"
        Dim regHklm As RegistryKey
        Dim registry_key As RegistryKey

        Try
            regHklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32) ' Für 32 Bit
            'Open a subKey as read-only
            registry_key = regHklm.OpenSubKey(sRef, False)

            If Not (registry_key Is Nothing) Then
                sOut = registry_key.GetValue("LmsLicenseServers").ToString
            End If


        Catch
            sOut = String.Empty
        End Try
        Return sOut
    End Function
End Class

Namespace NewHelper

    ''' <summary>
    ''' Same members and values as the AlveRio enums but separate types. Converting between the two
    ''' needs an explicit cast.
    ''' </summary>
    Public Enum OptionType
        NONE = 0
        STANDALONE_OPTION
        DCT
        DCI
        ONLINE_INTERFACE
        LASER_PROBE
        VISION_PROBE
        NUM_TYPES
    End Enum

    ''' <summary>
    ''' The numbering starts at 0 in the same order as the top-level Product, so a cast keeps the
    ''' number: member 4 in one is member 4 in the other.
    ''' </summary>
    Public Enum Product
        NONE = 0
        PCDMIS
        PLANNER
        RESHAPER
        BLADE
        GEAR
        EDM
        STI
        DATAPAGE_PLUS
        NCGAGE
        NUM_PRODUCTS
    End Enum

End Namespace
