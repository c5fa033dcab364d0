' Checks whether licence options are granted by loading the SolletixLicensing library at run time
' and calling its static methods through reflection, so this code compiles without a reference to
' it. LoadAssembly finds the DLL beside the executing assembly, and GetSolletixLicensingType and
' GetSolletixLicensingoptionType resolve its licence and option classes. Init or InitHasp must run
' the library's Init before GetOptions or a module query gives useful data. GetOptions returns
' LicenseOptionHelper wrappers, which the shared check functions filter for licensed entries and
' match by exact option name, while the shared bUseLMS flag records which mode the library was
' last started in. Exceptions caught here are shown in a message box, and the caller then sees
' False, Nothing or an uninitialised library.
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Collections.Generic

''' <summary>
''' Each instance holds its own cached assembly and types, so a fresh instance makes loading and
''' type lookup run again; only the static fields are shared between Default and Dongle.
''' </summary>
Public Class SolletixLicensingHelper

#Region "Props"
    Private Const MAX_PATH As Integer = 260

    '<summary>
    'Gets the product's registry key.
    '</summary>
    '<param name="regKey">Buffer for the returned registry key.</param>
    '<param name="size">Length of the buffer.</param>
    <DllImport("pcdutilities.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="GetProductRegistryKey")>
    Public Shared Function GetProductRegistryKey(<MarshalAs(UnmanagedType.LPTStr)> regKey As String, size As UInt32) As Integer
    End Function


    ''' <summary>
    ''' Shared by every instance, so a dongle check that clears it also affects Default until the
    ''' next parameterless Init sets it again from ConfiguratorLogic.
    ''' </summary>
    Private Shared _bUseLMS As Boolean

    ''' <summary>
    ''' Stays Nothing until LoadAssembly finds the library file; once set, LoadAssembly skips
    ''' loading for this instance.
    ''' </summary>
    Private _solletixLicensingAss As Assembly = Nothing
    ''' <summary>
    ''' Cached after the first successful lookup; while it is Nothing, the next call tries the
    ''' lookup again.
    ''' </summary>
    Private _solletixLicensingType As Type = Nothing
    ''' <summary>
    ''' Cleared and looked up again on each call to GetSolletixLicensingoptionType, so it only holds
    ''' the latest result.
    ''' </summary>
    Private _solletixLicensingOptionType As Type = Nothing

    Private Shared _default As SolletixLicensingHelper = Nothing
    ''' <summary>
    ''' Created lazily on first access; IsMTAConverterLizensePresent replaces the backing field with
    ''' a new instance, so later callers get that replacement and its state.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As SolletixLicensingHelper
        Get
            If _default Is Nothing Then
                _default = New SolletixLicensingHelper()
            End If
            Return _default
        End Get
    End Property

    Private Shared _Dongle As SolletixLicensingHelper = Nothing
    ''' <summary>
    ''' Same lazy pattern as Default, but IsLizensePresentOnDongle replaces the instance before each
    ''' use, so its cached assembly and types are rebuilt on every dongle check.
    ''' </summary>
    Public Shared ReadOnly Property Dongle() As SolletixLicensingHelper
        Get
            If _Dongle Is Nothing Then
                _Dongle = New SolletixLicensingHelper()
            End If
            Return _Dongle
        End Get
    End Property

    ''' <summary>
    ''' Written by the parameterless Init from configuration and set to False by the dongle checks;
    ''' Init(Boolean) and InitHasp pass False to the library without reading it.
    ''' </summary>
    Public Shared Property bUseLMS() As Boolean
        Get
            Return _bUseLMS
        End Get

        Set(value As Boolean)
            _bUseLMS = value
        End Set
    End Property
#End Region


#Region "Funk _"
    ''' <summary>
    ''' Initialises the library in the configured mode, returns False quietly if either library
    ''' class cannot be resolved, and otherwise takes its result from the library's ModuleIsLicensed
    ''' method.
    ''' </summary>
    Public Shared Function IsDMISConverterLicensePresent() As Boolean
        Dim bResult As Boolean = False

        Try
            ' Init must run first so the library's static state matches the configured mode before
            ' any query.
            [Default].Init()

            Dim LicTpye As Type = [Default].GetSolletixLicensingType()
            ' Exit Try leaves bResult False without a message, which is how a missing library file
            ' shows up here.
            If LicTpye Is Nothing Then
                bResult = False
                Exit Try
            End If

            Dim LicOptionTpye As Type = [Default].GetSolletixLicensingoptionType()
            If LicOptionTpye Is Nothing Then
                bResult = False
                Exit Try
            End If

            Dim lo As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.DCI, lo)
            Dim lo_DCT As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.DCT, lo_DCT)
            Dim lo_Laser As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.LASER_PROBE, lo_Laser)
            Dim lo_None As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.NONE, lo_DCT)
            Dim lo_Num As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.NUM_TYPES, lo_Num)
            Dim lo_StandAlon As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, lo_StandAlon)
            Dim lo_Vision As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.VISION_PROBE, lo_Vision)
            Dim lo_NUM_PRODUCTS As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.NUM_PRODUCTS, OptionType.STANDALONE_OPTION, lo_NUM_PRODUCTS)
            Dim lo_PLANNER As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PLANNER, OptionType.NUM_TYPES, lo_PLANNER)
            ' Looked up by name among the public methods of the library class; if it is absent,
            ' the check reports False.
            Dim MI As MethodInfo = LicTpye.GetMethod("ModuleIsLicensed")
            If Not MI Is Nothing Then
                Dim Listtype As Type = GetType(List(Of )).MakeGenericType(LicOptionTpye)
                ' Invoked statically with no target and two fixed integer arguments; CBool
                ' converts the boxed return value, so a Nothing return also gives False.
                bResult = CBool(MI.Invoke(Nothing, {139, 0}))
                Exit Try
            Else
                bResult = False
                Exit Try
            End If

        Catch ex As Exception
            ' Any exception, including one thrown inside the invoked library method and wrapped by
            ' reflection, is shown to the user and the function returns False.
            Dim msg As String = String.Format("{0} - {1}", "SolletixLicensingHelper", "IsDMISConverterLicensePresent")
            MessageBox.Show(ex.Message, msg, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bResult
    End Function
    ''' <summary>
    ''' Searches licensed standalone options for an exact, case-sensitive name, first in the mode
    ''' chosen by Init and then, if there is no match, again after restarting the library through
    ''' InitHasp. Example: when asked for "X", a licensed option "x" does not match, so the second
    ''' pass runs.
    ''' </summary>
    Public Shared Function IsMTAConverterLizensePresent(sLizenseOption As String) As Boolean
        Dim bResult As Boolean = False

        Try
            Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")

            ' Init reads the configuration, so this first pass queries whichever mode
            ' ConfiguratorLogic selects.
            [Default].Init()

            Dim lo As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, lo)

            Dim lizenseOption As LicenseOptionHelper = Nothing
            Dim lizenseOption_temp As LicenseOptionHelper = Nothing

            Trace.WriteLine("Licensed Options are:")

            ' Filtern nach bereits guelltig lizenzierten Optionen
            Dim optionsList = lo.Where(Function(o) o.isLicensed = True).ToList()

            ' Anzeigen der guelltigen Optionen
            For Each lizenseOption_temp In optionsList
                Trace.WriteLine(lizenseOption_temp.OptionName)
            Next

            ' Suchen des Eintrags
            For Each lizenseOption_temp In optionsList
                ' String.Equals on two strings compares ordinally, so case and spaces must match
                ' exactly.
                If String.Equals(lizenseOption_temp.OptionName, sLizenseOption) Then
                    lizenseOption = lizenseOption_temp
                    Dim i As Integer = optionsList.IndexOf(lizenseOption)

                    If lizenseOption Is Nothing Then Exit For

                    Trace.WriteLine(
                        lizenseOption_temp.OptionName & ", IsLicensed = " & lizenseOption_temp.isLicensed)

                    Exit For
                End If
            Next

            ' A match in the first pass returns True here without touching the dongle; otherwise
            ' lizenseOption is still Nothing going into the second pass.
            If Not lizenseOption Is Nothing Then
                If lizenseOption.isLicensed = True Then
                    Trace.WriteLine(sLizenseOption & " was found on LMS Server")
                    bResult = True
                    Exit Try
                End If
            End If

            Trace.WriteLine("Looking for the MTA_License on Dongle")

            ' A new instance replaces Default so InitHasp runs against a fresh assembly cache;
            ' every later use of Default sees this instance.
            _default = New SolletixLicensingHelper
            ' Set before InitHasp so the shared flag reflects dongle mode; the next parameterless
            ' Init overwrites it from configuration.
            bUseLMS = False

            ' Runs the library's Init again with False and no second argument, which replaces the
            ' settings used in the first pass.
            [Default].InitHasp()

            Dim lo_CAD_Port As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, lo_CAD_Port)

            Trace.WriteLine("Licensed Options on Dongle are:")

            ' Filtern nach bereits guelltig lizenzierten Optionen
            Dim licensed_Modules As New List(Of LicenseOptionHelper)

            ' Same filtering as the first pass, done as an explicit loop that also logs each
            ' licensed name.
            For Each lizenseOption_temp In lo_CAD_Port
                If lizenseOption_temp.isLicensed = True Then
                    licensed_Modules.Add(lizenseOption_temp)
                    Trace.WriteLine(lizenseOption_temp.OptionName)
                End If
            Next

            ' Suchen des Eintrags
            For Each lizenseOption_temp In licensed_Modules
                If String.Equals(lizenseOption_temp.OptionName, sLizenseOption) Then
                    If lizenseOption_temp.isLicensed = True Then
                        lizenseOption = lizenseOption_temp
                        Dim i As Integer = licensed_Modules.IndexOf(lizenseOption)
                        Trace.WriteLine(sLizenseOption & "MTA_License was found on Dongle")
                        Exit For
                    End If
                End If
            Next

            ' Only a licensed match from the dongle pass gives True; with no match the function
            ' logs and returns False.
            If Not lizenseOption Is Nothing AndAlso lizenseOption.isLicensed = True Then
                If lizenseOption.isLicensed = True Then
                    Trace.WriteLine("MTA_License was found")
                    bResult = True
                    Exit Try
                End If
            End If

            Trace.WriteLine("MTA_License was not found")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsMTAConverterLizensePresent()", MessageBoxButton.OK,
                            MessageBoxImage.Error)
        End Try

        Return bResult
    End Function
    ''' <summary>
    ''' Checks a named standalone option only after InitHasp, never in the configured mode, using a
    ''' fresh Dongle instance on each call; returns True only for a licensed exact-name match.
    ''' </summary>
    Public Shared Function IsLizensePresentOnDongle(sOptionName As String) As Boolean
        Dim bResult As Boolean = False

        Try
            Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")

            ' Replacing the instance discards its cached assembly and class, so loading and type
            ' lookup run again for every check.
            _Dongle = New SolletixLicensingHelper()
            ' Changes the shared flag for all instances, including Default.
            bUseLMS = False

            Dongle.InitHasp()
            Dim lo As New List(Of LicenseOptionHelper)
            Dongle.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, lo)

            Dim LicenseOption As LicenseOptionHelper = Nothing
            Dim licenseOption_temp As LicenseOptionHelper = Nothing

            Trace.WriteLine("Licensed Options are:")

            ' Filtern nach bereits guelltig lizenzierten Optionen
            Dim optionsList As New List(Of LicenseOptionHelper)
            ' Unlicensed entries are dropped here, so the isLicensed test at the end can only fail
            ' when no name matched.
            For Each licenseOption_temp In lo
                If licenseOption_temp.isLicensed = True Then
                    optionsList.Add(licenseOption_temp)
                End If
            Next

            '' Anzeigen der guelltigen Optionen
            For Each licenseOption_temp In optionsList
                Trace.WriteLine(licenseOption_temp.OptionName)
            Next

            ' Suchen des Eintrags
            For Each licenseOption_temp In optionsList
                ' Ordinal, case-sensitive comparison; the first match in name order wins, because
                ' GetOptions sorts the list and the loop exits on the first hit.
                If String.Equals(licenseOption_temp.OptionName, sOptionName) Then
                    LicenseOption = licenseOption_temp
                    Dim i As Integer = optionsList.IndexOf(LicenseOption)
                    If LicenseOption Is Nothing Then
                        Exit For
                    End If
                    Trace.WriteLine(licenseOption_temp.OptionName & ", IsLicensed = " & licenseOption_temp.isLicensed)
                    Exit For
                End If
            Next

            ' With no match LicenseOption is Nothing and the function returns False after logging.
            If Not LicenseOption Is Nothing _
                AndAlso LicenseOption.isLicensed = True Then
                Trace.WriteLine(sOptionName & " was found")
                bResult = True
                Exit Try
            Else
                Trace.WriteLine(sOptionName & " was not found")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsLizensePresentOnDongle()", MessageBoxButton.OK,
                            MessageBoxImage.Error)
        End Try

        Return bResult
    End Function
    ''' <summary>
    ''' Uses the configured mode from Init, searches the DCT option list for one fixed name, and
    ''' returns True only if that entry is marked licensed; it does not filter by isLicensed
    ''' beforehand.
    ''' </summary>
    Public Shared Function IsBMWConverterLizensePresent() As Boolean
        Dim bResult As Boolean = False

        Try
            [Default].Init()
            Dim lo_DCT As New List(Of LicenseOptionHelper)
            [Default].GetOptions(Product.PCDMIS, OptionType.DCT, lo_DCT)

            Dim lizenseOption As LicenseOptionHelper = Nothing
            Dim lizenseOption_temp As LicenseOptionHelper = Nothing

            ' Suchen des Eintrags
            For Each lizenseOption_temp In lo_DCT
                ' Exact ordinal comparison against the fixed option name, so a differently cased
                ' name is not found.
                If String.Equals(lizenseOption_temp.OptionName, "BMW Translator") Then
                    lizenseOption = lizenseOption_temp
                    Dim i As Integer = lo_DCT.IndexOf(lizenseOption)
                    Exit For
                End If
            Next

            If Not lizenseOption Is Nothing _
                AndAlso lizenseOption.isLicensed = True Then
                bResult = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsBMWConverterLizensePresent()", MessageBoxButton.OK,
                            MessageBoxImage.Error)
        End Try

        Return bResult
    End Function
#End Region

#Region "Init"
    ''' <summary>
    ''' Resolves the library's option class by its full name on every call, because the field is
    ''' cleared first; returns Nothing when the library file is missing or the class is not in it.
    ''' </summary>
    Private Function GetSolletixLicensingoptionType() As Type

        Try
            Trace.WriteLine("GetSolletixLicensingoptionType()")

            ' Clearing the field makes the Is Nothing test below always true, so the lookup always
            ' runs against the cached assembly.
            _solletixLicensingOptionType = Nothing
            If _solletixLicensingOptionType Is Nothing Then
                Trace.WriteLine("GetSolletixLicensingoptionType() _solletixLicensingOptionType Is Nothing")
                ' LoadAssembly returns False only when it threw or this class's assembly has no
                ' location; a missing DLL still gives True with the assembly left Nothing, which
                ' the next test handles.
                If Not LoadAssembly() Then
                    Trace.WriteLine("GetSolletixLicensingoptionType() LoadAssembly is Nothing")
                    Return Nothing
                End If
                If Not _solletixLicensingAss Is Nothing Then
                    _solletixLicensingOptionType = _solletixLicensingAss.GetType("SolletixLicensing.LicenseOption")
                Else
                    Trace.WriteLine("GetSolletixLicensingoptionType() _solletixLicensingAss Is Nothing")
                End If
            End If

            If _solletixLicensingOptionType Is Nothing Then
                Trace.WriteLine("GetSolletixLicensingoptionType() _solletixLicensingOptionType Is Nothing")
            Else
                Trace.WriteLine("GetSolletixLicensingoptionType() _solletixLicensingOptionType = " & _solletixLicensingOptionType.ToString)
            End If

            Return _solletixLicensingOptionType

        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show(ex.Message, "GetSolletixLicensingoptionType", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            Trace.WriteLine("GetSolletixLicensingoptionType - Finally")
        End Try

    End Function

    ''' <summary>
    ''' Resolves and caches the library's main static class; returns Nothing when the library or
    ''' class is absent and retries on the next call.
    ''' </summary>
    Private Function GetSolletixLicensingType() As Type

        Try
            Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingType()")

            If _solletixLicensingType Is Nothing Then
                ' OrElse stops at a failed load, and the second test covers a DLL file that was
                ' not found.
                If Not LoadAssembly() OrElse _solletixLicensingAss Is Nothing Then
                    Trace.WriteLine("GetSolletixLicensingType = LoadAssembly Is Nothing")
                    Return Nothing
                End If
                ' Assembly.GetType with only a name returns Nothing rather than throwing when the
                ' class is missing.
                _solletixLicensingType = _solletixLicensingAss.GetType("SolletixLicensing.SolletixLicense")
            End If
            If _solletixLicensingType Is Nothing Then
                Trace.WriteLine("GetSolletixLicensingType = _solletixLicensingType Is Nothing")
            Else
                Trace.WriteLine("GetSolletixLicensingType _solletixLicensingType = " & _solletixLicensingType.ToString)
            End If


            Return _solletixLicensingType

        Catch ex As Exception
            ' As in the option-class lookup, the function falls through after the message and
            ' returns Nothing.
            MessageBox.Show(ex.Message, "GetSolletixLicensingType", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            Trace.WriteLine("GetSolletixLicensingType = Finally")
        End Try

    End Function

    ''' <summary>
    ''' Loads the library file once per instance with Assembly.LoadFile and reports True unless the
    ''' helper's own location is empty or loading throws.
    ''' </summary>
    Private Function LoadAssembly() As Boolean
        Trace.WriteLine("LoadAssembly()")
        Dim bResult As Boolean = False
        Dim sAssToLoad As String = String.Empty
        Dim sExePath As String = String.Empty

        Try
            If _solletixLicensingAss Is Nothing Then
                Trace.WriteLine("LoadAssembly() _solletixLicensingAss Is Nothing")
                ' This assembly's location is only tested for being non-empty; the folder actually
                ' used comes from the executing assembly in the next step.
                Dim sPath As String = Assembly.GetAssembly(Me.GetType).Location
                Trace.WriteLine("LoadAssembly() sPath: " & sPath)
                ' An empty location returns False without a message, so Init and GetOptions stop
                ' silently.
                If String.IsNullOrEmpty(sPath) Then
                    Return False
                End If
                sExePath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
                Trace.WriteLine("LoadAssembly() sExePath: " & sExePath)
                ' SolletixLicensing.dll must sit in the same directory as this helper's own assembly,
                ' not in the working directory.
                sAssToLoad = sExePath + "\" + "SolletixLicensing.dll"
                If System.IO.File.Exists(sAssToLoad) Then
                    Trace.WriteLine("LoadAssembly() System.IO.File.Exists(sAssToLoad) : " & sAssToLoad)
                    Trace.WriteLine("LoadAssembly() _solletixLicensingAss = Assembly.LoadFile(sAssToLoad)")
                    Trace.Flush()
                    ' LoadFile loads the exact file named, independent of the paths the runtime
                    ' probes for referenced assemblies.
                    _solletixLicensingAss = System.Reflection.Assembly.LoadFile(sAssToLoad)
                End If
            End If
            ' This is True whenever no exception occurs, including when SolletixLicensing.dll is
            ' absent. _solletixLicensingAss then stays Nothing, which is why callers check it before
            ' use.
            bResult = True

            Trace.WriteLine("LoadAssembly() - LoadAssembly = True")
            Trace.Flush()

        Catch ex As Exception
            Trace.WriteLine("LoadAssembly() Exception: " & ex.Message)
            Trace.Flush()
            ' Shows the attempted path, which is empty when the exception came before it was
            ' built; the function then returns False.
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & sAssToLoad,
                            "SolletixLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            Trace.WriteLine("LoadAssembly() - Finally")
        End Try

        Return bResult
    End Function

    '<summary>
    'Initialisiert die Bibliothek SolletixLicensing
    '</summary>
    Public Sub Init(IsSeachOnDongle As Boolean)

        Try
            Trace.WriteLine("Init()")
            If Not LoadAssembly() Then
                Return
            End If
            Dim t As Type = GetSolletixLicensingType()
            If t Is Nothing Then
                Return
            End If
            Trace.WriteLine(t.Assembly.CodeBase)
            ' The library's Init receives False and Nothing, the same arguments that InitHasp
            ' passes.
            Dim params As Object() = New Object() {False, Nothing}
            ' InvokeMember with a Nothing target calls a static method named Init; a missing or
            ' mismatched method throws and ends in the message box.
            t.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, params)
            Trace.WriteLine("Init() - SolletixLicensingType = " & t.ToString)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SolletixLicensingHelper - Init()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    '<summary>
    'Initialisiert die Bibliothek SolletixLicensing
    '</summary>
    Public Sub Init()

        Try
            Trace.WriteLine("Init()")
            If Not LoadAssembly() Then
                Return
            End If
            Dim t As Type = GetSolletixLicensingType()
            If t Is Nothing Then
                Return
            End If
            Trace.WriteLine(t.Assembly.CodeBase)

            ' Filled below: the first slot gets the configured mode flag, the second gets the
            ' server setting or Nothing.
            Dim params As Object() = New Object() {Nothing, Nothing}

            Dim PCDInfo As New PCDInfoNS.PCDInfo
            ' The key string from PCDInfo selects which configuration ConfiguratorLogic reads.
            Dim regKey As String = PCDInfo.PCDRunningVersion_HKLMRegistrySubkey
            Trace.WriteLine("Init() regKey = " & regKey)

            ' Stores the value in the shared flag, undoing any False left by an earlier dongle
            ' check.
            bUseLMS = ConfiguratorLogic.GetUseLMS(regKey)
            Trace.WriteLine("Init() UseLMS = " & bUseLMS)
            params(0) = bUseLMS
            ' Only when the flag is True is a server setting read; otherwise the second argument
            ' stays Nothing.
            If bUseLMS Then
                Dim [strLicenseServer] As String = ConfiguratorLogic.GetLicenseServer(regKey)
                params(1) = [strLicenseServer]
                Trace.WriteLine("LmsLicenseServers = " & [strLicenseServer])
            Else
                params(1) = Nothing
            End If
            ' Static call with the two assembled arguments; it must succeed before GetOptions
            ' returns meaningful data.
            t.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, params)
            Trace.WriteLine("Init() - SolletixLicensingType = " & t.ToString)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Init()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            Trace.WriteLine("Init() - Finally")
        End Try
    End Sub

    '<summary>
    'Initialisiert die Bibliothek SolletixLicensing
    '</summary>
    Public Sub InitHasp()
        Try
            Trace.WriteLine("InitHasp()")
            If Not LoadAssembly() Then
                Return
            End If
            Dim t As Type = GetSolletixLicensingType()
            If t Is Nothing Then
                Return
            End If
            Trace.WriteLine(t.Assembly.CodeBase)
            Dim params As Object() = New Object() {Nothing, Nothing}
            ' Forces the first argument to False and leaves the second as Nothing, independent of
            ' bUseLMS and of the configuration.
            params(0) = False
            t.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, params)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "InitHasp()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            Trace.WriteLine("InitHasp() - Finally")
        End Try
    End Sub

    ''' <summary>
    ''' Calls the library's static GetOptions with a list typed to the library's option class, built
    ''' at run time because that class is unknown at compile time. On success lo becomes a new list
    ''' of wrappers with empty names removed and sorted by name; when the library reports failure,
    ''' lo is left as passed in and the result is False.
    ''' </summary>
    Public Function GetOptions(pt As Product, ot As OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean
        Dim bResult As Boolean = True

        Try
            Trace.WriteLine("GetOptions()")
            ' Each early exit returns False without touching lo, so callers keep an unchanged,
            ' usually empty list.
            If Not LoadAssembly() Then
                bResult = False
                Return bResult
            End If

            Dim LicTpye As Type = GetSolletixLicensingType()
            If LicTpye Is Nothing Then
                Trace.WriteLine("GetOptions() - SolletixLicensingType is Nothing")
                bResult = False
                Return bResult
            End If
            Trace.WriteLine("GetOptions() - SolletixLicensingType = " & LicTpye.AssemblyQualifiedName)

            Dim LicOptionTpye As Type = GetSolletixLicensingoptionType()
            If LicOptionTpye Is Nothing Then
                Trace.WriteLine("GetOptions() - LicenseOptionType is Nothing")
                bResult = False
                Return bResult
            End If

            Trace.WriteLine("GetOptions() - LicenseOptionType = " & LicOptionTpye.AssemblyQualifiedName)

            Dim Loc_GetOptions As MethodInfo = LicTpye.GetMethod("GetOptions")
            If Not Loc_GetOptions Is Nothing Then
                Trace.WriteLine("GetOptions() - Loc_GetOptions = " + Loc_GetOptions.ToString)
                Dim listDefinition As Type = GetType(List(Of ))
                Trace.WriteLine("GetOptions() - listDefinition = " + listDefinition.ToString)
                ' Example: for the option class LicenseOption this builds List(Of LicenseOption),
                ' which the reflected method accepts where a List(Of Object) would fail argument
                ' conversion.
                Dim listType As Type = listDefinition.MakeGenericType(LicOptionTpye)
                Trace.WriteLine("GetOptions() - listType = " + listType.ToString)
                ' List(Of T) implements the non-generic IList, so the cast succeeds and the items
                ' can be enumerated without knowing T.
                Dim options As IList = TryCast(Activator.CreateInstance(listType), IList)
                Trace.WriteLine("GetOptions() - options.count = " & options.Count)
                ' The library fills the passed list in place, and its return value says whether
                ' the contents are valid.
                Dim resultObject As Object = Loc_GetOptions.Invoke(Nothing, New Object() {pt, ot, options})
                If resultObject Is Nothing Then
                    Trace.WriteLine("GetOptions() - resultObject Is Nothing")
                Else
                    Trace.WriteLine("GetOptions() - resultObject.GetType.ToString = " & resultObject.GetType.ToString)
                    Trace.WriteLine("GetOptions() - resultObject.ToString = " & resultObject.ToString)
                End If
                ' CBool of Nothing is False, so a method that returns nothing counts as failure.
                Dim result As Boolean = CBool(resultObject)
                If result Then
                    Trace.WriteLine("GetOptions() - result = true")
                    ' Clearing first keeps entries from an earlier call on the same list from
                    ' surviving.
                    lo.Clear()
                    For Each item As Object In options
                        lo.Add(New LicenseOptionHelper(item))
                    Next
                    ' Filtering and sorting create a new list, which is why lo is ByRef: the
                    ' caller's variable is reassigned. Example: names "B", "", "A" come back as
                    ' "A", "B".
                    lo = lo.Where(Function(x) Not String.IsNullOrEmpty(x.OptionName)).OrderBy(Function(x) x.OptionName).ToList()
                    bResult = True
                    Return True
                Else
                    Trace.WriteLine("GetOptions() - result = " & result.ToString())
                End If
            Else
                Trace.WriteLine("GetOptions() - Loc_GetOptions is Nothing")
            End If
            Trace.WriteLine("GetOptions() - Return False")
            ' Reached when the method is missing or returned False; lo keeps its incoming
            ' contents.
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptions", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        Finally
            Trace.WriteLine("GetOptions() - Finally")
        End Try
    End Function
#End Region


#Region "Public Funktionen _"

    ''' <summary>
    ''' Returns the string that the library's GetOptionTypeName gives for an option type, or Nothing
    ''' when the library or its class cannot be loaded; if that method is missing, the call throws
    ''' and the catch returns Nothing.
    ''' </summary>
    Public Function GetOptionTypeName(ot As OptionType) As String
        Try
            If Not LoadAssembly() Then
                Return Nothing
            End If

            Dim LicTpye As Type = GetSolletixLicensingType()
            If LicTpye Is Nothing Then
                Return Nothing
            End If
            ' DirectCast requires the returned object to be a String or Nothing; any other type
            ' throws and is caught below.
            Return DirectCast(LicTpye.GetMethod("GetOptionTypeName").Invoke(Nothing, New Object() {ot}), String)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptionTypeName", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return Nothing
        End Try
    End Function
#End Region


End Class
