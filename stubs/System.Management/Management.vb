' Stand-in for System.Management (WMI): ManagementClass, ManagementObject and PropertyData, with
' only the WMI classes and properties HardwareInfo reads, answered from this machine's /proc and
' /sys (Win32_Processor, Win32_DiskDrive, Win32_NetworkAdapterConfiguration,
' Win32_MotherboardDevice). A property a class does not have throws, as WMI does.
Imports System.IO
Imports System.Linq
Imports System.Net.NetworkInformation

Public Class PropertyData
    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object

    Friend Sub New(name As String, value As Object)
        Me.Name = name
        Me.Value = value
    End Sub
End Class

Public Class ManagementObject
    Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' An unknown property name throws KeyNotFoundException in this stub, where System.Management
    ''' throws ManagementException with the NotFound status. The default Item property below goes
    ''' through this getter and so throws the same way.
    ''' </summary>
    Public ReadOnly Property Properties(name As String) As PropertyData
        Get
            If Not Values.ContainsKey(name) Then Throw New KeyNotFoundException("Not found")
            Return New PropertyData(name, Values(name))
        End Get
    End Property

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Properties(name).Value
        End Get
    End Property
End Class

Public Class ManagementClass
    Private ReadOnly className As String

    ''' <summary>
    ''' The whole path is taken as the class name, so only a bare name such as Win32_Processor is
    ''' matched. A path with a namespace, which System.Management accepts, reaches no Case in
    ''' GetInstances and throws.
    ''' </summary>
    Public Sub New(path As String)
        className = path
    End Sub

    ''' <summary>
    ''' This returns a plain List rather than a ManagementObjectCollection. Each call reads /proc,
    ''' /sys and the network interfaces again instead of querying WMI.
    ''' </summary>
    Public Function GetInstances() As List(Of ManagementObject)
        Select Case className.ToLowerInvariant
            Case "win32_processor" : Return Processors()
            Case "win32_diskdrive" : Return DiskDrives()
            Case "win32_networkadapterconfiguration" : Return NetworkAdapters()
            Case "win32_motherboarddevice" : Return Motherboards()
        End Select
        ' An unknown class throws ArgumentException in this stub, where System.Management throws
        ' ManagementException with the InvalidClass status.
        Throw New ArgumentException("Invalid class " & className)
    End Function

    Private Shared Function ReadText(file As String) As String
        If Not IO.File.Exists(file) Then Return Nothing
        Return IO.File.ReadAllText(file).Trim
    End Function

    Private Shared Function NewObject(className As String) As ManagementObject
        Dim mo As New ManagementObject
        mo.Values("CreationClassName") = className
        mo.Values("SystemName") = Environment.MachineName
        mo.Values("Status") = "OK"
        Return mo
    End Function

    ''' <summary>The CPUID leaf 1 EDX feature bits in the order /proc/cpuinfo names them.</summary>
    Private Shared ReadOnly EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
        "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

    ''' <summary>One instance per physical package in /proc/cpuinfo.</summary>
    Private Shared Function Processors() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        Dim seen As New List(Of String)
        For Each block As String In File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim info As New Dictionary(Of String, String)
            For Each line As String In block.Split(CChar(vbLf))
                If line.Contains(":") Then info(line.Substring(0, line.IndexOf(":")).Trim) = line.Substring(line.IndexOf(":") + 1).Trim
            Next
            Dim package As String = If(info.ContainsKey("physical id"), info("physical id"), "0")
            If Not info.ContainsKey("processor") OrElse seen.Contains(package) Then Continue For
            seen.Add(package)

            Dim family As Integer = CInt(info("cpu family")), model As Integer = CInt(info("model")), stepping As Integer = CInt(info("stepping"))
            Dim flags As String() = info("flags").Split(" "c)
            Dim edx As UInteger = 0
            For bit As Integer = 0 To 31
                If EdxFlags(bit) <> "" AndAlso flags.Contains(EdxFlags(bit)) Then edx = edx Or (1UI << bit)
            Next
            ' The CPUID leaf 1 EAX signature: family 15 and up spill into the extended family, and
            ' families 6 and 15 keep the model's high nibble in the extended model.
            Dim baseFamily As Integer = Math.Min(family, 15)
            Dim highModel As Boolean = baseFamily = 6 OrElse baseFamily = 15
            Dim eax As Integer = stepping Or (If(highModel, model And 15, model) << 4) Or (baseFamily << 8) Or
                                 (If(highModel, model >> 4, 0) << 16) Or ((family - baseFamily) << 20)
            Dim is64 As Boolean = flags.Contains("lm")
            Dim mhz As UInteger = CUInt(Math.Round(Double.Parse(info("cpu MHz"), Globalization.CultureInfo.InvariantCulture)))
            Dim maxKhz As String = ReadText("/sys/devices/system/cpu/cpu" & info("processor") & "/cpufreq/cpuinfo_max_freq")
            Dim caption As String = String.Format("{0} Family {1} Model {2} Stepping {3}", If(info("vendor_id") = "AuthenticAMD", "AMD64", If(is64, "Intel64", "x86")), family, model, stepping)

            Dim mo As ManagementObject = NewObject("Win32_Processor")
            mo.Values("DeviceID") = "CPU" & package
            mo.Values("Name") = info("model name")
            mo.Values("Caption") = caption
            mo.Values("Description") = caption
            mo.Values("Manufacturer") = info("vendor_id")
            mo.Values("ProcessorId") = edx.ToString("X8") & eax.ToString("X8")
            mo.Values("NumberOfCores") = CUInt(If(info.ContainsKey("cpu cores"), info("cpu cores"), "1"))
            mo.Values("NumberOfLogicalProcessors") = CUInt(If(info.ContainsKey("siblings"), info("siblings"), "1"))
            mo.Values("CurrentClockSpeed") = mhz
            mo.Values("MaxClockSpeed") = If(maxKhz Is Nothing, mhz, CUInt(CLng(maxKhz) \ 1000))
            mo.Values("AddressWidth") = CUShort(If(is64, 64, 32))
            mo.Values("DataWidth") = CUShort(If(is64, 64, 32))
            mo.Values("Architecture") = CUShort(If(is64, 9, 0))
            mo.Values("ProcessorType") = CUShort(3)
            mo.Values("Level") = CUShort(family)
            mo.Values("Revision") = CUShort((model << 8) Or stepping)
            mo.Values("Stepping") = CStr(stepping)
            ' Cache sizes in KB, from cpu0's cache entries ("1024K").
            For Each index As String In Directory.GetDirectories("/sys/devices/system/cpu/cpu0/cache", "index*")
                Dim level As String = ReadText(Path.Combine(index, "level"))
                If level = "2" OrElse level = "3" Then mo.Values("L" & level & "CacheSize") = CUInt(ReadText(Path.Combine(index, "size")).TrimEnd("K"c))
            Next
            result.Add(mo)
        Next
        Return result
    End Function

    ''' <summary>The block devices backed by a device (loop and zram have none), in name order.</summary>
    Private Shared Function DiskDrives() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        Dim names As String() = Directory.GetDirectories("/sys/block").Select(Function(d) Path.GetFileName(d)).
            Where(Function(n) Directory.Exists("/sys/block/" & n & "/device")).OrderBy(Function(n) n).ToArray
        For i As Integer = 0 To names.Length - 1
            Dim sys As String = "/sys/block/" & names(i)
            Dim model As String = If(ReadText(sys & "/device/model"), names(i))
            Dim sectors As ULong = CULng(ReadText(sys & "/size"))
            Dim mo As ManagementObject = NewObject("Win32_DiskDrive")
            mo.Values("Index") = CUInt(i)
            mo.Values("DeviceID") = "/dev/" & names(i)
            mo.Values("Name") = "/dev/" & names(i)
            mo.Values("Model") = model
            mo.Values("Caption") = model
            mo.Values("Description") = "Disk drive"
            mo.Values("Size") = sectors * 512UL
            mo.Values("TotalSectors") = sectors
            mo.Values("BytesPerSector") = CUInt(ReadText(sys & "/queue/hw_sector_size"))
            mo.Values("SerialNumber") = If(ReadText(sys & "/serial"), ReadText(sys & "/device/serial"))
            mo.Values("MediaType") = If(ReadText(sys & "/removable") = "1", "Removable Media", "Fixed hard disk media")
            mo.Values("Partitions") = CUInt(Directory.GetDirectories(sys, names(i) & "*").Length)
            ' The MBR disk signature, as WMI gives it; none (Nothing) without an MBR or read access.
            mo.Values("Signature") = Nothing
            Try
                Dim mbr(511) As Byte
                Using fs As FileStream = File.OpenRead("/dev/" & names(i))
                    If fs.Read(mbr, 0, 512) = 512 AndAlso mbr(510) = &H55 AndAlso mbr(511) = &HAA Then mo.Values("Signature") = BitConverter.ToUInt32(mbr, 440)
                End Using
            Catch ex As Exception
            End Try
            result.Add(mo)
        Next
        Return result
    End Function

    Private Shared Function NetworkAdapters() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        Dim interfaces As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        For Each dir As String In Directory.GetDirectories("/sys/class/net").OrderBy(Function(d) CInt(ReadText(d & "/ifindex")))
            Dim name As String = Path.GetFileName(dir)
            Dim ni As NetworkInterface = interfaces.FirstOrDefault(Function(n) n.Name = name)
            Dim addresses As String() = If(ni Is Nothing, New String() {}, ni.GetIPProperties.UnicastAddresses.Select(Function(a) a.Address.ToString).ToArray)
            Dim mac As String = ReadText(dir & "/address")
            Dim uevent As String = If(ReadText(dir & "/device/uevent"), "")
            Dim driver As String = uevent.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("DRIVER=")).Select(Function(l) l.Substring(7)).FirstOrDefault
            Dim mo As ManagementObject = NewObject("Win32_NetworkAdapterConfiguration")
            mo.Values("Index") = CUInt(ReadText(dir & "/ifindex"))
            mo.Values("InterfaceIndex") = CUInt(ReadText(dir & "/ifindex"))
            mo.Values("Caption") = String.Format("[{0}] {1}", ReadText(dir & "/ifindex"), name)
            mo.Values("Description") = name
            mo.Values("SettingID") = name
            mo.Values("ServiceName") = driver
            mo.Values("MACAddress") = If(mac Is Nothing OrElse mac.Trim("0"c, ":"c) = "", Nothing, mac.ToUpperInvariant)
            mo.Values("MTU") = CUInt(ReadText(dir & "/mtu"))
            mo.Values("IPEnabled") = addresses.Length > 0
            mo.Values("IPAddress") = If(addresses.Length > 0, addresses, Nothing)
            mo.Values("DNSHostName") = Environment.MachineName
            result.Add(mo)
        Next
        Return result
    End Function

    Private Shared Function Motherboards() As List(Of ManagementObject)
        Dim mo As ManagementObject = NewObject("Win32_MotherboardDevice")
        mo.Values("DeviceID") = "Motherboard"
        mo.Values("Name") = "Motherboard"
        mo.Values("Caption") = "Motherboard"
        mo.Values("Description") = "Motherboard"
        mo.Values("PrimaryBusType") = If(Directory.Exists("/sys/bus/pci/devices"), "PCI", Nothing)
        Return New List(Of ManagementObject) From {mo}
    End Function
End Class
