' Reads hardware details through WMI (System.Management). Each query opens a ManagementClass named
' after a ManagmentClassName member and looks up properties named after members of the private
' Properties_* enums, so only the enum member names matter, never their numeric values. The shared
' List walks every instance of a class and writes one text line per readable property. The nested
' DiskDrive, Motherboard, NetworkAdapters and Processors classes forward to it with a fixed class.
' The other helpers return one value from the first instance found, or a fixed default when there
' is none, and no state is kept between calls.
Imports System.Management
Imports System.Text

Public Class HardwareInfo

#Region "List"
    ''' <summary>
    ''' Each member name is passed as a string to mo.Properties, so it must match the WMI property
    ''' spelling exactly; a name the class lacks only drops that line from List's output.
    ''' </summary>
    Private Enum Properties_DiskDrive
        Availability
        BytesPerSector
        Capabilities
        CapabilityDescriptions
        Caption
        CompressionMethod
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CreationClassName
        DefaultBlockSize
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        ErrorMethodology
        FirmwareRevision
        Index
        InstallDate
        InterfaceType
        LastErrorCode
        Manufacturer
        MaxBlockSize
        MaxMediaSize
        MediaLoaded
        MediaType
        MinBlockSize
        Model
        Name
        NeedsCleaning
        NumberOfMediaSupported
        Partitions
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        SCSIBus
        SCSILogicalUnit
        SCSIPort
        SCSITargetId
        SectorsPerTrack
        SerialNumber
        Signature
        Size
        Status
        StatusInfo
        SystemCreationClassName
        SystemName
        TotalCylinders
        TotalHeads
        TotalSectors
        TotalTracks
        TracksPerCylinder
    End Enum

    ''' <summary>
    ''' These names are read against Win32_NetworkAdapterConfiguration, which List selects for
    ''' NetworkAdapters.
    ''' </summary>
    Private Enum Properties_NetworkAdapter
        ArpAlwaysSourceRoute
        ArpUseEtherSNAP
        Caption
        DatabasePath
        DeadGWDetectEnabled
        DefaultIPGateway
        DefaultTOS
        DefaultTTL
        Description
        DHCPEnabled
        DHCPLeaseExpires
        DHCPLeaseObtained
        DHCPServer
        DNSDomain
        DNSDomainSuffixSearchOrder
        DNSEnabledForWINSResolution
        DNSHostName
        DNSServerSearchOrder
        DomainDNSRegistrationEnabled
        ForwardBufferMemory
        FullDNSRegistrationEnabled
        GatewayCostMetric
        IGMPLevel
        Index
        InterfaceIndex
        IPAddress
        IPConnectionMetric
        IPEnabled
        IPFilterSecurityEnabled
        IPPortSecurityEnabled
        IPSecPermitIPProtocols
        IPSecPermitTCPPorts
        IPSecPermitUDPPorts
        IPSubnet
        IPUseZeroBroadcast
        IPXAddress
        IPXEnabled
        IPXFrameType
        IPXMediaType
        IPXNetworkNumber
        IPXVirtualNetNumber
        KeepAliveInterval
        KeepAliveTime
        MACAddress
        MTU
        NumForwardPackets
        PMTUBHDetectEnabled
        PMTUDiscoveryEnabled
        ServiceName
        SettingID
        TcpipNetbiosOptions
        TcpMaxConnectRetransmissions
        TcpMaxDataRetransmissions
        TcpNumConnections
        TcpUseRFC1122UrgentPointer
        TcpWindowSize
        WINSEnableLMHostsLookup
        WINSHostLookupFile
        WINSPrimaryServer
        WINSScopeID
        WINSSecondaryServer
    End Enum

    ''' <summary>
    ''' Used for Win32_MotherboardDevice; as with the other lists, the order of members does not
    ''' affect lookups, only the order of lines in List.
    ''' </summary>
    Private Enum Properties_Motherboard
        Availability
        Caption
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CreationClassName
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        InstallDate
        LastErrorCode
        Name
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        PrimaryBusType
        RevisionNumber
        SecondaryBusType
        Status
        StatusInfo
        SystemCreationClassName
        SystemName
    End Enum

    Private Enum Properties_Processor
        AddressWidth
        Architecture
        Availability
        Caption
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CpuStatus
        CreationClassName
        CurrentClockSpeed
        CurrentVoltage
        DataWidth
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        ExtClock
        Family
        InstallDate
        L2CacheSize
        L2CacheSpeed
        L3CacheSize
        L3CacheSpeed
        LastErrorCode
        Level
        LoadPercentage
        Manufacturer
        MaxClockSpeed
        Name
        NumberOfCores
        NumberOfLogicalProcessors
        OtherFamilyDescription
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        ProcessorId
        ProcessorType
        Revision
        Role
        SocketDesignation
        Status
        StatusInfo
        Stepping
        SystemCreationClassName
        SystemName
        UniqueId
        UpgradeMethod
        Version
        VoltageCaps
    End Enum

    ''' <summary>
    ''' Enum.GetName turns each member into the literal WMI class name, so renaming a member changes
    ''' which class is queried.
    ''' </summary>
    Public Enum ManagmentClassName
        Win32_DiskDrive
        Win32_NetworkAdapterConfiguration
        Win32_MotherboardDevice
        Win32_Processor
        Win32_PhysicalMedia
    End Enum

    ''' <summary>
    ''' Returns one line per instance and property in the form "index: property: value" followed by
    ''' lineBreak, so the caller chooses "&lt;br /&gt;" for HTML or a newline for plain text; with
    ''' no instances the result is an empty string.
    ''' </summary>
    Public Shared Function List(lineBreak As String, className As ManagmentClassName) As String
        Dim result As New StringBuilder

        ' A className outside the Select cases leaves enumType as Nothing.
        Dim enumType As Type = Nothing
        Select Case className
            Case ManagmentClassName.Win32_DiskDrive
                enumType = GetType(Properties_DiskDrive)
            Case ManagmentClassName.Win32_NetworkAdapterConfiguration
                enumType = GetType(Properties_NetworkAdapter)
            Case ManagmentClassName.Win32_MotherboardDevice
                enumType = GetType(Properties_Motherboard)
            Case ManagmentClassName.Win32_Processor
                enumType = GetType(Properties_Processor)
            Case ManagmentClassName.Win32_PhysicalMedia
                ' Read with the disk drive names, as GetPhysicalMediaSerialNumber does; the ones
                ' Win32_PhysicalMedia lacks are skipped below.
                enumType = GetType(Properties_DiskDrive)
        End Select

        Dim mc As New ManagementClass(System.Enum.GetName(GetType(ManagmentClassName), className))
        ' Starting at -1 and incrementing before use numbers the first instance 0, the second 1,
        ' and so on, so lines from different devices can be told apart.
        Dim k As Integer = -1
        For Each mo As ManagementObject In mc.GetInstances
            k += 1
            For Each p As String In System.Enum.GetNames(enumType)
                ' An empty Catch makes any failing lookup or conversion skip just that property,
                ' for example a name the class lacks or a value that cannot be turned into a
                ' String, instead of aborting the whole listing.
                Try
                    ' Example: for the first processor with lineBreak "<br />", the Name property
                    ' gives "0: Name: " plus its value plus "<br />"; the Integer k and the Object
                    ' value are converted to String on assignment into the array.
                    Dim m() As String = {k, mo.Properties(p).Name, mo.Properties(p).Value, lineBreak}
                    result.AppendFormat("{0}: {1}: {2}{3}", m)
                Catch : End Try
            Next
        Next

        Return result.ToString
    End Function

#End Region


#Region "DiskDrive"
    Public Class DiskDrive

        ''' <summary>
        ''' No return type is declared, so the caller gets an Object that holds the String from
        ''' HardwareInfo.List.
        ''' </summary>
        Public Shared Function List(lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_DiskDrive)
        End Function


        ''' <summary>
        ''' Zwraca ID dysku twardego.  Korzysta jednak z pierwszego znalezionego dysku.
        ''' <para />Metoda = Win32_DiskDrive.signature
        ''' </summary>
        ''' <param name="volumeLetter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Get_HDD_ID(Optional volumeLetter As Char = "c"c) As UInteger
            Return GetFirtDiskDriveSignature()
        End Function


        ''' <summary>
        ''' Compares each logical disk Name with the letter plus a colon, both in lower case, so
        ''' "C"c and "c"c both match "C:".
        ''' </summary>
        Private Shared Function GetVolumeSerialNumber(volumeLetter As Char) As UInteger
            Dim mc As New ManagementClass("Win32_LogicalDisk")
            For Each mo As ManagementObject In mc.GetInstances
                Try
                    If Convert.ToString(mo("Name")).ToLower = String.Format("{0}:", volumeLetter.ToString.ToLower) Then
                        ' VolumeSerialNumber comes back as hex text, so prefixing "&H" lets CUInt
                        ' parse it as hexadecimal; for example "1A2B" becomes 6699. Any error on a
                        ' disk moves on to the next one.
                        Return CUInt("&H" & mo("VolumeSerialNumber"))
                    End If
                Catch ex As Exception

                End Try
            Next
            ' Nothing converts to 0 for a UInteger, so 0 is returned when no matching disk is
            ' found.
            Return Nothing
        End Function

        Private Shared Function GetFirtDiskDriveSignature() As UInteger
            Dim n As String = System.Enum.GetName(GetType(HardwareInfo.ManagmentClassName), HardwareInfo.ManagmentClassName.Win32_DiskDrive)
            Dim p As String = System.Enum.GetName(GetType(HardwareInfo.Properties_DiskDrive), HardwareInfo.Properties_DiskDrive.Signature)
            Dim mc As New ManagementClass(n)
            For Each mo As ManagementObject In mc.GetInstances
                ' Returns from the first iteration, so only the first instance that WMI enumerates
                ' is read; a Nothing value converts to 0.
                Return CUInt(mo.Properties(p).Value)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the SerialNumber name from Properties_DiskDrive because Win32_PhysicalMedia has no
        ''' enum of its own here.
        ''' </summary>
        Private Shared Function GetPhysicalMediaSerialNumber() As String
            Dim n As String = System.Enum.GetName(GetType(HardwareInfo.ManagmentClassName), HardwareInfo.ManagmentClassName.Win32_PhysicalMedia)
            Dim p As String = System.Enum.GetName(GetType(HardwareInfo.Properties_DiskDrive), HardwareInfo.Properties_DiskDrive.SerialNumber)
            Dim mc As New ManagementClass(n)
            For Each mo As ManagementObject In mc.GetInstances
                ' The Object value is converted to String on return; with no instances the loop
                ' body never runs and "unknown" is returned.
                Return mo.Properties(p).Value
            Next
            Return "unknown"
        End Function

    End Class
#End Region


#Region "Motherboard"
    Public Class Motherboard
        ''' <summary>
        ''' Forwards to HardwareInfo.List with Win32_MotherboardDevice and returns its String as
        ''' Object.
        ''' </summary>
        Public Shared Function List(lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_MotherboardDevice)
        End Function
    End Class
#End Region


#Region "NetworkAdapters"
    Public Class NetworkAdapters
        ''' <summary>
        ''' Lists every adapter configuration instance; each one gets its own index prefix in the
        ''' output.
        ''' </summary>
        Public Shared Function List(lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_NetworkAdapterConfiguration)
        End Function
    End Class
#End Region


#Region "Processors"
    Public Class Processors
        Public Shared Function List(lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_Processor)
        End Function


        ''' <summary>
        ''' Zwraca ID Procesora używając metody Win32_Processor.ProcessorId
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetFirtCpuId() As String
            ' The class and property names are produced from the enums, so they stay in step with
            ' what List reads.
            Dim n As String = System.Enum.GetName(GetType(HardwareInfo.ManagmentClassName), HardwareInfo.ManagmentClassName.Win32_Processor)
            Dim p As String = System.Enum.GetName(GetType(HardwareInfo.Properties_Processor), HardwareInfo.Properties_Processor.ProcessorId)
            Dim mc As New ManagementClass(n)
            For Each mo As ManagementObject In mc.GetInstances
                Return mo.Properties(p).Value
            Next
            ' Returned only when the processor class has no instances, keeping the result
            ' non-empty.
            Return "0000000000000000"
        End Function

    End Class
#End Region


End Class
