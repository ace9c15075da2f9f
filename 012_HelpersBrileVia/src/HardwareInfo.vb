' Reads hardware details from WMI through System.Management. The nested DiskDrive, Motherboard,
' NetworkAdapters and Processors classes each pass one ManagmentClassName to the shared List. List
' maps that name to a private enum whose member names are the WMI property names, then writes one
' line per instance and property. The helper functions open a WMI class, read one property from
' its first instance and return a fallback if there are no instances. Enum member names are passed
' to WMI as they are written, so their spelling must match the WMI class and property names
' exactly.
Imports System.Management
Imports System.Text

Public Class HardwareInfo

#Region "ENUM"

    ''' <summary>
    ''' Each member's name is used as the WMI class name. Win32_PhysicalMedia has no property list,
    ''' so List returns an empty string for it.
    ''' </summary>
    Public Enum ManagmentClassName
        Win32_DiskDrive
        Win32_NetworkAdapterConfiguration
        Win32_MotherboardDevice
        Win32_Processor
        Win32_PhysicalMedia
    End Enum

    ''' <summary>
    ''' Member names are read with Enum.GetNames and used as WMI property keys. Their order sets the
    ''' line order in List.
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

#End Region
    ''' <summary>
    ''' Only the four classes handled below are mapped to a property list; any other class lists nothing.
    ''' </summary>
    Public Shared Function List(ByVal lineBreak As String, ByVal className As ManagmentClassName) As String
        ' The result holds lines shaped as "index: property: value" plus lineBreak. For example,
        ' with lineBreak "<br />", the first drive's Model line reads "0: Model: …<br />".
        Dim result As New StringBuilder()

        Dim propertyType As Type = Nothing

        Select Case className
            Case ManagmentClassName.Win32_DiskDrive
                propertyType = GetType(Properties_DiskDrive)
            Case ManagmentClassName.Win32_NetworkAdapterConfiguration
                propertyType = GetType(Properties_NetworkAdapter)
            Case ManagmentClassName.Win32_MotherboardDevice
                propertyType = GetType(Properties_Motherboard)
            Case ManagmentClassName.Win32_Processor
                propertyType = GetType(Properties_Processor)
        End Select
        If propertyType Is Nothing Then Return result.ToString()
        ' Both Using blocks dispose the WMI class and the instance collection when the loop ends.
        Using mc As New ManagementClass(System.Enum.GetName(GetType(ManagmentClassName), className))
        ' Starts at -1 and is raised before each instance is listed, so the first instance is
        ' numbered 0, the second 1, and so on.
        Dim number As Integer = -1
        Using moc As ManagementObjectCollection = mc.GetInstances()
        For Each mo As ManagementObject In moc
            number += 1
            For Each propertyName As String In System.Enum.GetNames(propertyType)
                ' If reading or converting one property throws, that line is left out and the loop
                ' goes on to the next property.
                Try
                    Dim parameters As String() = {number, mo.Properties(propertyName).Name, CStr(mo.Properties(propertyName).Value), lineBreak}
                    result.AppendFormat("{0}: {1}: {2}{3}", parameters)
                Catch
                End Try
            Next
            ' Each instance is disposed once all of its properties have been read.
            mo.Dispose()
        Next
        End Using
        End Using
        Return result.ToString
    End Function
#Region "class DiskDrive"
    Public Class DiskDrive

        ''' <summary>
        ''' Lists every property from Properties_DiskDrive for each Win32_DiskDrive instance.
        ''' </summary>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_DiskDrive)
        End Function


        ''' <summary>
        ''' Returns the Signature of the first Win32_DiskDrive instance, or 0 if there is none.
        ''' </summary>
        Public Shared Function Get_HDD_ID(Optional ByVal volumeLetter As Char = "c") As UInteger
            Return GetFirtDiskDriveSignature()
        End Function

#Region "helpers"
        ''' <summary>
        ''' Finds the Win32_LogicalDisk whose Name matches the letter plus a colon, ignoring case,
        ''' and reads its VolumeSerialNumber as hexadecimal. For example, "1A2B3C4D" becomes
        ''' &amp;H1A2B3C4D, which is 439041101.
        ''' </summary>
        Private Shared Function GetVolumeSerialNumber(ByVal volumeLetter As Char) As UInteger
            Dim mc As New ManagementClass("Win32_LogicalDisk")
            Dim ex As Exception

            For Each mo As ManagementObject In mc.GetInstances()
                ' An instance whose Name or serial fails to read or convert is skipped. If no
                ' instance matches, the result is 0.
                Try
                    If Convert.ToString(mo("Name")).ToLower = String.Format("{0}:", volumeLetter.ToString.ToLower) Then
                        Return CUInt("&H" & mo("VolumeSerialNumber"))
                    End If
                Catch ex
                End Try
            Next
            Return 0
        End Function
        Private Shared Function GetFirtDiskDriveSignature() As UInteger
            Dim sMgmtClass As String = [Enum].GetName(GetType(ManagmentClassName), _
       ManagmentClassName.Win32_DiskDrive)
            Dim sMgmtProperty As String = [Enum].GetName(GetType(Properties_DiskDrive), _
                 Properties_DiskDrive.Signature)
            ' The Return inside the loop leaves on the first instance. The Using blocks then
            ' dispose the instance, the collection and the class.
            Using mc As New ManagementClass(sMgmtClass)
            Using moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc
                Using mo
                    ' The signature is converted with CUInt, so the property value must fit a
                    ' UInteger.
                    Return CUInt(mo.Properties(sMgmtProperty).Value)
                End Using
            Next
            End Using
            End Using
            Return 0
        End Function
        Private Shared Function GetPhysicalMediaSerialNumber() As String
            Dim sMgmtClass As String = [Enum].GetName(GetType(ManagmentClassName), _
ManagmentClassName.Win32_PhysicalMedia)
            ' The property name comes from Properties_DiskDrive, but it is read from
            ' Win32_PhysicalMedia instances. Only the spelling "SerialNumber" matters here.
            Dim sMgmtProperty As String = [Enum].GetName(GetType(Properties_DiskDrive), _
                 Properties_DiskDrive.SerialNumber)
            Using mc As New ManagementClass(sMgmtClass)
            Using moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc
                Using mo
                    Return CStr(mo.Properties(sMgmtProperty).Value)
                End Using
            Next
            End Using
            End Using
            ' "unknown" is returned only when WMI reports no physical media instances.
            Return "unknown"
        End Function

#End Region

    End Class
#End Region

#Region "class Motherboard"
    Public Class Motherboard
        ''' <summary>
        ''' Lists every property from Properties_Motherboard for each Win32_MotherboardDevice
        ''' instance.
        ''' </summary>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_MotherboardDevice)
        End Function
    End Class
#End Region

#Region "class NetworkAdapters"
    Public Class NetworkAdapters
        ''' <summary>
        ''' Lists every property from Properties_NetworkAdapter for each
        ''' Win32_NetworkAdapterConfiguration instance.
        ''' </summary>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_NetworkAdapterConfiguration)
        End Function
    End Class
#End Region

#Region "class Processors"
    Public Class Processors
        ''' <summary>
        ''' Lists every property from Properties_Processor for each Win32_Processor instance.
        ''' </summary>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_Processor)
        End Function

        ''' <summary>
        ''' Returns the ProcessorId of the first Win32_Processor instance, converted with CStr. The
        ''' Using blocks dispose the WMI objects on return.
        ''' </summary>
        Public Shared Function GetFirtCpuId() As String
            Dim sMgmtClass As String = [Enum].GetName(GetType(ManagmentClassName), _
                       ManagmentClassName.Win32_Processor)
            Dim sMgmtProperty As String = [Enum].GetName(GetType(Properties_Processor), _
                                 Properties_Processor.ProcessorId)
            Using mc As New ManagementClass(sMgmtClass)
            Using moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc
                Using mo
                    Return CStr(mo.Properties(sMgmtProperty).Value)
                End Using
            Next
            End Using
            End Using
            ' A string of sixteen zeros is returned only when WMI reports no processor instances.
            Return "0000000000000000"
        End Function
    End Class
#End Region

End Class
