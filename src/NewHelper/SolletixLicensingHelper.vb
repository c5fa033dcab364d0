' Loads a licensing assembly from the directory of the executing assembly at run time and drives
' it through reflection. Init or InitHasp invoke the licensing type's shared Init with a
' two-element argument array. GetOptions then has that type fill a generic list of its option type
' and wraps each entry in a LicenseOptionHelper. Each public instance method first runs
' LoadAssembly and the type lookup itself. The lazily created shared instances Default and Dongle
' keep separate loaded state, while bUseLMS is shared by all of them and is rewritten by Init. The
' shared license checks combine these steps, trace the licensed option names, and show errors in a
' message box instead of throwing.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows
Imports AlveRio.NewHelper

Namespace NewHelper
 ''' <summary>
 ''' Wraps the licensing component SolletixLicensing.dll, which is loaded at run time. All calls into it
 ''' go through reflection. Each instance keeps its own loaded assembly and type references.
 ''' </summary>
 Public Class SolletixLicensingHelper

  ''' <summary>
  ''' Shared by every instance, so Init on one instance changes the value seen by Dongle and by all
  ''' callers; Init sets it from configuration and IsMTAConverterLizensePresent sets it to False
  ''' before InitHasp.
  ''' </summary>
  Private Shared _bUseLMS As Boolean

  ''' <summary>
  ''' Assigned only by LoadAssembly; while it stays Nothing, each LoadAssembly call tries loading
  ''' the file again.
  ''' </summary>
  Private _solletixLicensingAss As Assembly = Nothing
  ''' <summary>
  ''' Filled by GetSolletixLicensingType and reused by later calls on the same instance.
  ''' </summary>
  Private _solletixLicensingType As Type = Nothing
  ''' <summary>
  ''' Cleared and looked up again on every call of GetSolletixLicensingoptionType.
  ''' </summary>
  Private _solletixLicensingOptionType As Type = Nothing

  Const MAX_PATH As Integer = 260

  <DllImport("pcdutilities.dll", EntryPoint:="GetProductRegistryKey", CallingConvention:=CallingConvention.Cdecl)>
  Public Shared Function GetProductRegistryKey(
    <MarshalAs(UnmanagedType.LPTStr)>
    ByVal regKey As String,
    ByVal size As UInt32) As Integer
  End Function

  Private Shared _default As SolletixLicensingHelper = Nothing
  Private Shared _Dongle As SolletixLicensingHelper = Nothing

  ''' <summary>
  ''' Created on first read. IsMTAConverterLizensePresent replaces the backing field, so a reference
  ''' taken earlier keeps its own assembly and type fields while later reads see the new instance.
  ''' </summary>
  Public Shared ReadOnly Property [Default] As SolletixLicensingHelper
    Get

      If _default Is Nothing Then
        _default = New SolletixLicensingHelper
      End If

      Return _default
    End Get
  End Property

  ''' <summary>
  ''' Separate instance from Default, so dongle queries keep their own loaded assembly and type
  ''' references.
  ''' </summary>
  Public Shared ReadOnly Property Dongle As SolletixLicensingHelper
    Get

      If _Dongle Is Nothing Then

        _Dongle = New SolletixLicensingHelper
      End If

      Return _Dongle
    End Get
  End Property

  Public Shared Property bUseLMS As Boolean
    Get
      Return _bUseLMS
    End Get
    Set(value As Boolean)
      _bUseLMS = value
    End Set
  End Property

#Region "Dongle Zeugs"

  ''' <summary>
  ''' Searches the licensed standalone options for "MTA Converter" twice. The first pass follows
  ''' Init, which may use a license server, and only traces. The second follows InitHasp on a fresh
  ''' Default instance with bUseLMS set to False, and only the second pass decides the result. Any
  ''' exception is shown and yields False.
  ''' </summary>
  Public Shared Function IsMTAConverterLizensePresent() As Boolean
    Dim bLizensePresent As Boolean = False
    Try

      Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")
      SolletixLicensingHelper.Default.Init()
      Dim optionList As New List(Of LicenseOptionHelper)
      SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, optionList)
      Dim myOption As LicenseOptionHelper = Nothing
      Dim optionLoop As LicenseOptionHelper = Nothing
      Dim idxlo As Int32

      Trace.WriteLine("Licensed Options are:")
      Dim optionLoopList As New List(Of LicenseOptionHelper)
      ' Only licensed options go into the second list, so the name search below sees licensed
      ' entries only.
      For Each optionLoop In optionList
        If optionLoop.isLicensed Then
          optionLoopList.Add(optionLoop)
        End If
      Next

      For Each optionLoop In optionLoopList
        Trace.WriteLine(optionLoop.OptionName)
      Next

      For Each optionLoop In optionLoopList
        If String.Equals(optionLoop.OptionName, "MTA Converter") Then
          myOption = optionLoop
          idxlo = optionLoopList.IndexOf(myOption)
          If (myOption Is Nothing) Then

            Exit For
          Else

            Trace.WriteLine(optionLoop.OptionName & ", IsLicensed = " & optionLoop.isLicensed)
          End If

          Exit For
        End If
      Next

      ' Cleared so the first pass cannot affect the returned value.
      myOption = Nothing
      Trace.WriteLine("Looking for the MTA_License on Dongle")

      '###############################
      '    Dongle
      '###############################
      _default = New SolletixLicensingHelper
      SolletixLicensingHelper.bUseLMS = False
      SolletixLicensingHelper.Default.InitHasp()
      Dim optionListDongle As New List(Of LicenseOptionHelper)
      SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, optionListDongle)
      Trace.WriteLine("Licensed Options on Dongle are:")
      Dim optionLoopListDongle As New List(Of LicenseOptionHelper)
      For Each optionLoop In optionListDongle
        If (optionLoop.isLicensed) Then
          optionLoopListDongle.Add(optionLoop)
          Trace.WriteLine(optionLoop.OptionName)
        End If
      Next

      'Named to look for.
      For Each optionLoop In optionLoopListDongle
        ' The shared String.Equals compares ordinally, so the name must match exactly; for example
        ' "mta converter" is not found.
        If String.Equals(optionLoop.OptionName, "MTA Converter") AndAlso optionLoop.isLicensed Then
          myOption = optionLoop
          idxlo = optionLoopListDongle.IndexOf(myOption)
          Trace.WriteLine("MTA_License was found on Dongle")

          Exit For
        End If
      Next

      If Not myOption Is Nothing AndAlso myOption.isLicensed AndAlso myOption.isLicensed() Then

        bLizensePresent = True
        Return bLizensePresent
      Else

        Trace.WriteLine("MTA_License was not found")
        Return bLizensePresent
      End If

    Catch ex As Exception

      MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsMTAConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
    End Try

    Return bLizensePresent
  End Function

  ''' <summary>
  ''' Initialises the Dongle instance with InitHasp, collects its licensed standalone options and
  ''' traces their names and the matching entry. Errors are shown in a message box and return False.
  ''' </summary>
  Public Shared Function IsMTAConverterLizensePresentOnDongle() As Boolean
    Dim bLizensePresent As Boolean = False
    Try

      Trace.WriteLine("Shared Function IsMTAConverterLizensePresent() As Boolean")
      SolletixLicensingHelper.Dongle.InitHasp()
      Dim optionList As New List(Of LicenseOptionHelper)
      SolletixLicensingHelper.Dongle.GetOptions(Product.PCDMIS, OptionType.STANDALONE_OPTION, optionList)
      Dim myOption As LicenseOptionHelper = Nothing
      Dim optionLoop As LicenseOptionHelper = Nothing
      Dim idxlo As Int32

      Trace.WriteLine("Licensed Options are:")
      Dim optionLoopList As New List(Of LicenseOptionHelper)
      For Each optionLoop In optionList
        If optionLoop.isLicensed Then
          optionLoopList.Add(optionLoop)
        End If
      Next

      For Each optionLoop In optionLoopList
        Trace.WriteLine(optionLoop.OptionName)
      Next

      For Each optionLoop In optionLoopList
        If String.Equals(optionLoop.OptionName, "MTA Converter") Then
          myOption = optionLoop
          idxlo = optionLoopList.IndexOf(myOption)
          If (myOption Is Nothing) Then

            Exit For
          Else

            Trace.WriteLine(optionLoop.OptionName & ", IsLicensed = " & optionLoop.isLicensed)
          End If

          Exit For
        End If
      Next

      myOption = Nothing

      If Not myOption Is Nothing AndAlso myOption.isLicensed AndAlso myOption.isLicensed() Then

        bLizensePresent = True
        Return bLizensePresent
      Else

        Trace.WriteLine("MTA_License was not found")
        Return bLizensePresent
      End If

    Catch ex As Exception

      MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsLizensePresentOnDongle()", MessageBoxButton.OK, MessageBoxImage.Error)
    End Try

    Return bLizensePresent
  End Function

#End Region

  ''' <summary>
  ''' Uses Default after Init and options of type DCT. Unlike the MTA checks, it searches every
  ''' returned option, licensed or not, and returns True only when the first exact name match is
  ''' licensed. If GetOptions fails, the list stays empty and the result is False.
  ''' </summary>
  Public Shared Function IsBMWConverterLizensePresent() As Boolean
    Dim bLizensePresent As Boolean = False
    Try

      SolletixLicensingHelper.Default.Init()
      Dim optionList As New List(Of LicenseOptionHelper)
      SolletixLicensingHelper.Default.GetOptions(Product.PCDMIS, OptionType.DCT, optionList)
      Dim myOption As LicenseOptionHelper = Nothing
      Dim optionLoop As LicenseOptionHelper = Nothing
      Dim idxlo As Int32
      For Each optionLoop In optionList
        If String.Equals(optionLoop.OptionName, "BMW Translator") Then
          myOption = optionLoop
          idxlo = optionList.IndexOf(myOption)

          Exit For
        End If
      Next
      If Not myOption Is Nothing AndAlso myOption.isLicensed Then

        bLizensePresent = True

        Return bLizensePresent
      Else

        Return bLizensePresent
      End If

    Catch ex As Exception

      MessageBox.Show(ex.Message, "SolletixLicensingHelper - IsBMWConverterLizensePresent()", MessageBoxButton.OK, MessageBoxImage.Error)
    End Try

    Return bLizensePresent
  End Function

  ''' <summary>
  ''' Looks up SolletixLicensing.LicenseOption in the loaded assembly. Returns Nothing when loading
  ''' fails, when the type is absent, or after an error has been shown.
  ''' </summary>
  Private Function GetSolletixLicensingoptionType() As Type
    Dim solletixLicensingoptionTypetoReturn As Type = Nothing

    Try

      Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType()")
      ' Cleared before the lookup, so each call fetches the type from the assembly again.
      _solletixLicensingOptionType = Nothing
      If (Me._solletixLicensingOptionType Is Nothing) Then

        If Not LoadAssembly() Then

          Return Nothing
        Else

          ' LoadAssembly also returns True when the file was not found, so the assembly field is
          ' tested separately here.
          If Not _solletixLicensingAss Is Nothing Then

            Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingAss IsNot Nothing")
            ' Assembly.GetType with only a name returns Nothing for an unknown type instead of
            ' throwing; that case is traced and passed on as Nothing.
            _solletixLicensingOptionType = _solletixLicensingAss.GetType("SolletixLicensing.LicenseOption")
            If (_solletixLicensingOptionType Is Nothing) Then

              Trace.WriteLine("SolletixLicensingHelper - GetSolletixLicensingoptionType() _solletixLicensingOptionType Is Nothing")
            End If
          End If
        End If
      End If

      solletixLicensingoptionTypetoReturn = _solletixLicensingOptionType

    Catch ex As Exception

      MessageBox.Show(ex.Message, "GetSolletixLicensingoptionType", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try

    Return solletixLicensingoptionTypetoReturn
  End Function

  ''' <summary>
  ''' Caches SolletixLicensing.SolletixLicense per instance after the first successful lookup. Returns Nothing
  ''' when loading fails or after an error has been shown.
  ''' </summary>
  Private Function GetSolletixLicensingType() As Type
    Dim solletixLicensingTypetoReturn As Type = Nothing

    Try


      ' A failed lookup leaves the field Nothing, so the next call tries again.
      If (Me._solletixLicensingType Is Nothing) Then

        If Not LoadAssembly() OrElse _solletixLicensingAss Is Nothing Then

          Return Nothing
        End If

        ' May yield Nothing if the type name is absent; Init, InitHasp, GetOptions and
        ' GetOptionTypeName all test for that before invoking.
        _solletixLicensingType = _solletixLicensingAss.GetType("SolletixLicensing.SolletixLicense")
      End If

      solletixLicensingTypetoReturn = _solletixLicensingType

    Catch ex As Exception

      MessageBox.Show(ex.Message, "GetSolletixLicensingType", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try

    Return solletixLicensingTypetoReturn
  End Function

  ''' <summary>
  ''' The function name serves as the result variable and starts as False. It becomes True once the
  ''' try block completes, also when the assembly was already loaded or the file was missing. It
  ''' stays False only for an empty location of this assembly or after a shown exception.
  ''' </summary>
  Private Function LoadAssembly() As Boolean

    Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly()")
    Dim sAssToLoad As String = String.Empty
    Dim sExePath As String = String.Empty
    Try
      If _solletixLicensingAss Is Nothing Then
        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss Is Nothing")
        ' Den Pfad der SolletixLicensingHelper.dll holen
        Dim sPath = System.Reflection.Assembly.GetAssembly(Me.GetType).Location
        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sPath: " + sPath)
        ' Location is empty for an assembly loaded from bytes; no directory can then be derived.
        If String.IsNullOrEmpty(sPath) Then
          Return False
        End If

        ' GetExecutingAssembly is the assembly holding this code; for example a location
        ' X\Helper.dll gives X\SolletixLicensing.dll to load.
        sExePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() sExePath: " + sExePath)
        ' SolletixLicensing.dll sollte noch im gleichen Pfad liegen. Mit voller Pfad angabe laden.
        sAssToLoad = sExePath + "\SolletixLicensing.dll"
        If File.Exists(sAssToLoad) Then

          Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() System.IO.File.Exists(sAssToLoad) : " + sAssToLoad)

          Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() _solletixLicensingAss = Assembly.LoadFile(sAssToLoad)")
          Trace.Flush()
          ' LoadFile takes exactly this path instead of searching the usual probing locations.
          _solletixLicensingAss = System.Reflection.Assembly.LoadFile(sAssToLoad)
        End If

      End If
      LoadAssembly = True
      Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() LoadAssembly = True")
      Trace.Flush()

    Catch ex As Exception
      Trace.WriteLine("Class SolletixLicensingHelper - LoadAssembly() Exception: " & ex.Message)
      Trace.Flush()
      MessageBox.Show(ex.Message + vbCrLf + vbCrLf + sAssToLoad, "SolletixLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try

    Return LoadAssembly

  End Function

  ''' <summary>
  ''' Reads the registry subkey of the running version and takes the license server flag and server
  ''' name from configuration. It stores the flag in the shared bUseLMS and invokes the licensing
  ''' type's shared Init with flag and server. It returns silently when loading or lookup fails and
  ''' shows any exception.
  ''' </summary>
  Public Sub Init()

    Try


      Trace.WriteLine("Class SolletixLicensingHelper - Init()")

      If Not LoadAssembly() Then
        Return
      End If

      Dim solletixLicensingTypetoUse As Type = GetSolletixLicensingType()
      If solletixLicensingTypetoUse Is Nothing Then
        Return
      End If

      Trace.WriteLine(solletixLicensingTypetoUse.Assembly.CodeBase)

      ' An upper bound of 1 gives two elements, Args(0) and Args(1).
      Dim Args(1) As Object

      Dim regKey As String

      Dim pcdIfno As New PCDInfoNS.PCDInfo
      regKey = pcdIfno.PCDRunningVersion_HKLMRegistrySubkey

      Trace.WriteLine("regKey = " & regKey)

      SolletixLicensingHelper.bUseLMS = ConfiguratorLogic.GetUseLMS(regKey)
      Trace.WriteLine("UseLMS = " & SolletixLicensingHelper.bUseLMS)
      Args(0) = SolletixLicensingHelper.bUseLMS

      If SolletixLicensingHelper.bUseLMS Then
        Dim lmsServer As String = ConfiguratorLogic.GetLicenseServer(regKey)

        Trace.WriteLine("lmsServer = " & lmsServer)

        Args(1) = lmsServer
      Else

        ' Without a license server, no server name is passed.
        Args(1) = Nothing
      End If

      ' A Nothing target invokes a shared member. SolletixLicense.Init must accept these two arguments
      ' in this order.
      solletixLicensingTypetoUse.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, Args)

    Catch ex As Exception

      MessageBox.Show(ex.Message, "Init", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      Return
    End Try

  End Sub

  ''' <summary>
  ''' Invokes the same shared Init as Init, but with the flag fixed to False and without reading
  ''' configuration or changing bUseLMS.
  ''' </summary>
  Public Sub InitHasp()

    Try

      Trace.WriteLine("Class SolletixLicensingHelper - InitHasp()")

      If Not LoadAssembly() Then
        Return
      End If

      Dim solletixLicensingTypetoUse As Type = GetSolletixLicensingType()
      If solletixLicensingTypetoUse Is Nothing Then
        Return
      End If

      Trace.WriteLine(solletixLicensingTypetoUse.Assembly.CodeBase)

      Dim Args(1) As Object

      ' Args(1) is never assigned, so it is passed as Nothing, like the non-server branch of Init.
      Args(0) = False

      solletixLicensingTypetoUse.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, Args)

    Catch ex As Exception

      MessageBox.Show(ex.Message, "InitHasp", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      Return
    End Try

  End Sub

  ''' <summary>
  ''' Builds a List of the reflected option type with MakeGenericType so the shared GetOptions can
  ''' fill it with product, option type and list. On True, lo is replaced by one wrapper per entry
  ''' in the same order; for example three entries give three LicenseOptionHelper items. On any
  ''' failure, lo keeps its previous contents and the result is False.
  ''' </summary>
  Public Function GetOptions(ByVal pt As AlveRio.NewHelper.Product, ByVal ot As AlveRio.NewHelper.OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean

    Try

      If Not LoadAssembly() Then
        Return False
      End If


      Dim solletixLicensingTypetoUse As Type = GetSolletixLicensingType()
      If solletixLicensingTypetoUse Is Nothing Then
        Return False
      End If

      Dim solletixLicensingOptionTypetoUse As Type = GetSolletixLicensingoptionType()
      If solletixLicensingOptionTypetoUse Is Nothing Then
        Return False
      End If

      Dim GetOptionsMI As MethodInfo
      Dim GetOptionsInvokeResult As Boolean

      GetOptionsMI = solletixLicensingTypetoUse.GetMethod("GetOptions")
      If GetOptionsMI IsNot Nothing Then

        ' The reflected method needs a list of its own option type, which is only known at run
        ' time, so the closed generic type is built here.
        Dim GenericListType As Type = GetType(List(Of )).MakeGenericType(New Type() {solletixLicensingOptionTypetoUse})
        Dim list As IList = TryCast(Activator.CreateInstance(GenericListType),
                                                IList)
        ' The list is passed as an object reference, so entries added by the invoked method are
        ' read afterwards; the returned Object is converted to Boolean.
        GetOptionsInvokeResult = GetOptionsMI.Invoke(Nothing, New Object() {pt, ot, list})

        If GetOptionsInvokeResult Then

          Dim i As Object
          ' Cleared only after a successful call, so a failure leaves the caller's earlier entries
          ' in place.
          lo.Clear()
          For Each i In list
            lo.Add(New LicenseOptionHelper(i))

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
  ''' Invokes the shared GetOptionTypeName with the option type and casts the result to String. It
  ''' returns Nothing when loading or the type lookup fails, or after an exception has been shown.
  ''' </summary>
  Public Function GetOptionTypeName(ByVal ot As AlveRio.NewHelper.OptionType) As String

    Dim GetOptionTypeNameInvokeResult As String

    Try

      If Not LoadAssembly() Then
        Return Nothing
      End If


      Dim solletixLicensingTypetoUse As Type = GetSolletixLicensingType()
      If solletixLicensingTypetoUse Is Nothing Then
        Return Nothing
      End If


      Dim GetOptionTypeNameMI As MethodInfo

      GetOptionTypeNameMI = solletixLicensingTypetoUse.GetMethod("GetOptionTypeName")
      GetOptionTypeNameInvokeResult = DirectCast(GetOptionTypeNameMI.Invoke(Nothing, New Object() {ot}), String)


      Return GetOptionTypeNameInvokeResult

    Catch ex As Exception

      MessageBox.Show(ex.Message, "GetOptionTypeName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
      Return Nothing
    End Try

  End Function

End Class
End Namespace
