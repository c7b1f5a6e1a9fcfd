Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    '''   A strongly-typed resource class, for looking up localized strings, etc.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MercuryAPITest.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property DescriptionWith2Spaces() As String
            Get
                Return ResourceManager.GetString("DescriptionWith2Spaces", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorColonWith1Space() As String
            Get
                Return ResourceManager.GetString("ErrorColonWith1Space", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExitingApplication() As String
            Get
                Return ResourceManager.GetString("ExitingApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FoundGeminiEQUALS() As String
            Get
                Return ResourceManager.GetString("FoundGeminiEQUALS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FrmLoadingWithVersionLOG() As String
            Get
                Return ResourceManager.GetString("FrmLoadingWithVersionLOG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetNumberAttachedDevicesFailed() As String
            Get
                Return ResourceManager.GetString("GetNumberAttachedDevicesFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HexFormatSpecifierForFTDI() As String
            Get
                Return ResourceManager.GetString("HexFormatSpecifierForFTDI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IDColon4Spaces() As String
            Get
                Return ResourceManager.GetString("IDColon4Spaces", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InitUsbReaderForSerialLOG() As String
            Get
                Return ResourceManager.GetString("InitUsbReaderForSerialLOG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LocID2Spaces() As String
            Get
                Return ResourceManager.GetString("LocID2Spaces", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property M5eFW_1_7_5_3() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("M5eFW_1_7_5_3", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property MRdrMgrConnectionStatusChangedNotConnected() As String
            Get
                Return ResourceManager.GetString("MRdrMgrConnectionStatusChangedNotConnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MRdrMgrConnectionStatusChangedSerialXActivation() As String
            Get
                Return ResourceManager.GetString("MRdrMgrConnectionStatusChangedSerialXActivation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MRdrMgrReaderInformationChangeSerialXFWX() As String
            Get
                Return ResourceManager.GetString("MRdrMgrReaderInformationChangeSerialXFWX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MerlinSNX() As String
            Get
                Return ResourceManager.GetString("MerlinSNX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MicroFW_1_B_2_5() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("MicroFW_1_B_2_5", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property NA() As String
            Get
                Return ResourceManager.GetString("NA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NanoFW_1_9_0_1B() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("NanoFW_1_9_0_1B", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property NeedsTobeUpgraded() As String
            Get
                Return ResourceManager.GetString("NeedsTobeUpgraded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfFTDIDevicesFound() As String
            Get
                Return ResourceManager.GetString("NumberOfFTDIDevicesFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReaderConnectionLost() As String
            Get
                Return ResourceManager.GetString("ReaderConnectionLost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReaderInErrorState() As String
            Get
                Return ResourceManager.GetString("ReaderInErrorState", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReaderReady() As String
            Get
                Return ResourceManager.GetString("ReaderReady", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReaderStopped() As String
            Get
                Return ResourceManager.GetString("ReaderStopped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchingForAFTDIDevice() As String
            Get
                Return ResourceManager.GetString("SearchingForAFTDIDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Secs0Colon1() As String
            Get
                Return ResourceManager.GetString("Secs0Colon1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SerialNumberWith3Spaces() As String
            Get
                Return ResourceManager.GetString("SerialNumberWith3Spaces", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartingFirmwareUpload() As String
            Get
                Return ResourceManager.GetString("StartingFirmwareUpload", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatusColon() As String
            Get
                Return ResourceManager.GetString("StatusColon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheFirmwareVersionInstalledMatchesTheLatestAvailable() As String
            Get
                Return ResourceManager.GetString("TheFirmwareVersionInstalledMatchesTheLatestAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisLibraryAppMayNotBeCompatibleWithThisFirmwareVersion() As String
            Get
                Return ResourceManager.GetString("ThisLibraryAppMayNotBeCompatibleWithThisFirmwareVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TmrDingGettingListOfFTDIDevices() As String
            Get
                Return ResourceManager.GetString("TmrDingGettingListOfFTDIDevices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeWith2Spaces() As String
            Get
                Return ResourceManager.GetString("TypeWith2Spaces", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingToShutDown() As String
            Get
                Return ResourceManager.GetString("WaitingToShutDown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingUpToSomeMinutesToCompleteUpgrade() As String
            Get
                Return ResourceManager.GetString("WaitingUpToSomeMinutesToCompleteUpgrade", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
