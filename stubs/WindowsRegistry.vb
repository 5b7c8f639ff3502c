' Stand-in for what Windows keeps in its registry and Mono's empty registry lacks: the hardware
' description that protectPLST.ellenor reads (the processor's taken from /proc/cpuinfo where it can
' be read), and HKCU\SOFTWARE\Microsoft\CTF\TIP. Each is written only where it is absent.
Namespace StandIn
    Public Module WindowsRegistry
        Public Sub Fill()
            Dim cpu As New Dictionary(Of String, String)
            If File.Exists("/proc/cpuinfo") Then
                For Each line In File.ReadLines("/proc/cpuinfo")
                    Dim colon = line.IndexOf(":"c)
                    If colon < 0 Then Exit For ' a blank line ends the first processor
                    cpu(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Next
            End If
            Using system = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System")
                SetIfAbsent(system, "SystemBiosVersion", {"STANDIN - 1", "BIOS Date: 01/01/20 Ver: 1.00"}, RegistryValueKind.MultiString)
                SetIfAbsent(system, "Capabilities", 2163015, RegistryValueKind.DWord)
            End Using
            Using processor = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
                SetIfAbsent(processor, "Identifier", String.Format("x86 Family {0} Model {1} Stepping {2}",
                    CpuValue(cpu, "cpu family"), CpuValue(cpu, "model"), CpuValue(cpu, "stepping")), RegistryValueKind.String)
                SetIfAbsent(processor, "FeatureSet", &H21193FFF, RegistryValueKind.DWord)
                SetIfAbsent(processor, "VendorIdentifier", CpuValue(cpu, "vendor_id"), RegistryValueKind.String)
            End Using
            Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\CTF\TIP").Close()
        End Sub

        Private Function CpuValue(cpu As Dictionary(Of String, String), name As String) As String
            Return If(cpu.ContainsKey(name), cpu(name), "0")
        End Function

        Private Sub SetIfAbsent(key As RegistryKey, name As String, value As Object, kind As RegistryValueKind)
            If key.GetValue(name) Is Nothing Then key.SetValue(name, value, kind)
        End Sub
    End Module
End Namespace
