' Stand-in for WMI (GetObject("winmgmts:…"), which fails under Mono): it answers the three queries of
' 004's GetUPath and GetUID from the USB disks that the host setting FOXTABLE_USB lists, as
' "E:=USBSTOR\DISK&VEN_X\ABC123&0;F:=…" (drive letter and PNP device id, one partition each).
Imports System.Text.RegularExpressions

Namespace Foxtable

    Public Class Wmi
        Public Class Item
            Public DeviceId, PNPDeviceID As String
        End Class

        ''' <summary>The USB disks, their partitions (of disk n) or the logical disk (of partition n).</summary>
        Public Function ExecQuery(ByVal query As String) As List(Of Item)
            Dim usb = If(Environment.GetEnvironmentVariable("FOXTABLE_USB"), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(d) d.Split({"="c}, 2)).ToList()
            Dim n = Regex.Match(query, "DeviceID='\D*(\d+)").Groups(1).Value
            If query.Contains("Win32_DiskDriveToDiskPartition") Then Return New List(Of Item) From {New Item With {.DeviceId = "Disk #" & n & ", Partition #0"}}
            If query.Contains("Win32_LogicalDiskToPartition") Then Return New List(Of Item) From {New Item With {.DeviceId = usb(CInt(n))(0)}}
            Return usb.Select(Function(d, i) New Item With {.DeviceId = "\\.\PHYSICALDRIVE" & i, .PNPDeviceID = d(1)}).ToList()
        End Function
    End Class

End Namespace
