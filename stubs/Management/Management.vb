' Stand-in for System.Management (WMI), whose Mono build throws NotImplementedException.
' It answers the two queries the programs make from this machine's /proc and /sys:
' Win32_Processor (ProcessorId) and Win32_NetworkAdapterConfiguration (IPEnabled, MACAddress).

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal ParamArray pairs() As Object)
            For i As Integer = 0 To pairs.Length - 2 Step 2
                props(CStr(pairs(i))) = pairs(i + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                If Not props.TryGetValue(propertyName, value) Then Throw New ManagementException("Not found")
                Return value
            End Get
        End Property
    End Class

    Public Class ManagementException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Only enumeration is offered, unlike the System.Management collection, which also has Count
    ''' and is IDisposable, so a Using block or a Count call on it does not compile against this
    ''' stub.
    ''' </summary>
    Public Class ManagementObjectCollection
        Implements IEnumerable
        Private ReadOnly items As List(Of ManagementObject)

        Friend Sub New(ByVal items As List(Of ManagementObject))
            Me.items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly queryString As String

        Public Sub New(ByVal queryString As String)
            Me.queryString = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New List(Of ManagementObject)
            ' Only the class name in the query is looked at, so a WHERE clause such as IPEnabled =
            ' True filters nothing here, unlike WMI, and adapters that are down still come back
            ' with IPEnabled False.
            If queryString.IndexOf("Win32_Processor", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each cpu As String In File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim id As String = ProcessorId(cpu)
                    If id IsNot Nothing Then found.Add(New ManagementObject("ProcessorId", id))
                Next
            ElseIf queryString.IndexOf("Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each dev As String In Directory.GetDirectories("/sys/class/net")
                    Dim mac As String = File.ReadAllText(Path.Combine(dev, "address")).Trim().ToUpperInvariant()
                    Dim up As Boolean = File.ReadAllText(Path.Combine(dev, "operstate")).Trim() <> "down" AndAlso mac <> "00:00:00:00:00:00"
                    found.Add(New ManagementObject("IPEnabled", up, "MACAddress", If(up, mac, Nothing)))
                Next
            Else
                Throw New ManagementException("Invalid class")
            End If
            Return New ManagementObjectCollection(found)
        End Function

        ' The processor's CPUID signature (leaf 1: EDX feature bits, then EAX) as 16 hex digits; on Arm its feature
        ' bits as the kernel numbers them (HWCAP), then its MIDR. Nothing for a block without processor fields.
        Private Shared Function ProcessorId(ByVal cpu As String) As String
            Dim fields As New Dictionary(Of String, String)
            For Each line As String In cpu.Split(CChar(vbLf))
                Dim p As Integer = line.IndexOf(":"c)
                If p > 0 Then fields(line.Substring(0, p).Trim()) = line.Substring(p + 1).Trim()
            Next
            If fields.ContainsKey("CPU implementer") Then
                Dim midr As Long = (Convert.ToInt64(fields("CPU implementer"), 16) << 24) Or (Convert.ToInt64(fields("CPU variant"), 16) << 20) Or ((CLng(Val(fields("CPU architecture"))) And &HF) << 16) Or (Convert.ToInt64(fields("CPU part"), 16) << 4) Or CLng(Val(fields("CPU revision")))
                Return FeatureBits(fields("Features"), {"fp", "asimd", "evtstrm", "aes", "pmull", "sha1", "sha2", "crc32", "atomics", "fphp", "asimdhp", "cpuid", "asimdrdm", "jscvt", "fcma", "lrcpc", "dcpop", "sha3", "sm3", "sm4", "asimddp", "sha512", "sve", "asimdfhm", "dit", "uscat", "ilrcpc", "flagm", "ssbs", "sb", "paca", "pacg"}) & midr.ToString("X8")
            End If
            If Not fields.ContainsKey("cpu family") Then Return Nothing
            Dim family As Integer = CInt(Val(fields("cpu family")))
            Dim model As Integer = CInt(Val(fields("model")))
            Dim stepping As Integer = CInt(Val(fields("stepping")))
            Dim eax As Long = stepping Or ((model And &HF) << 4) Or (Math.Min(family, 15) << 8) Or ((model >> 4) << 16) Or (Math.Max(family - 15, 0) << 20)
            Return FeatureBits(fields("flags"), {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}) & eax.ToString("X8")
        End Function

        ' Bit n set where the feature list holds names(n), as 8 hex digits.
        Private Shared Function FeatureBits(ByVal list As String, ByVal names() As String) As String
            Dim flags As New HashSet(Of String)(list.Split(" "c))
            Dim bits As Long = 0
            For bit As Integer = 0 To 31
                If flags.Contains(names(bit)) Then bits = bits Or (1L << bit)
            Next
            Return bits.ToString("X8")
        End Function
    End Class

End Namespace
