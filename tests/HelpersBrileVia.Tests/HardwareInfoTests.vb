Imports System.IO
Imports HelpersBrileVia

Public Class HardwareInfoTests

    <Fact>
    Public Sub HardwareInfo_AnswersFromThisMachine()
        ' The first "model name" line is split at ":" and the value after it is trimmed, giving
        ' the name the listing must show for processor 0.
        Dim modelName As String = File.ReadAllLines("/proc/cpuinfo").First(Function(l) l.StartsWith("model name")).Split(":"c)(1).Trim

        ' Entries are listed as "index: Name: value" followed by the separator passed in.
        Assert.Contains("0: Name: " & modelName & "|", HardwareInfo.Processors.List("|"))
        ' The CPU id is 16 upper-case hex digits and must not be all zeros.
        Assert.Matches("^[0-9A-F]{16}$", HardwareInfo.Processors.GetFirtCpuId())
        Assert.NotEqual("0000000000000000", HardwareInfo.Processors.GetFirtCpuId())
        Assert.Contains("Description: lo|", HardwareInfo.NetworkAdapters.List("|"))
        ' Array-valued properties (the loopback's addresses) are left out of the listing.
        Assert.DoesNotContain("System.String[]", HardwareInfo.NetworkAdapters.List("|"))
        Assert.Contains("0: Name: Motherboard|", HardwareInfo.Motherboard.List("|"))
    End Sub

End Class
