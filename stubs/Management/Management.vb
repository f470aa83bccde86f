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
            If queryString.IndexOf("Win32_Processor", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each cpu As String In File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    found.Add(New ManagementObject("ProcessorId", ProcessorId(cpu)))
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

        ' The processor's CPUID signature (leaf 1: EDX feature bits, then EAX) as 16 hex digits.
        Private Shared Function ProcessorId(ByVal cpu As String) As String
            Dim fields As New Dictionary(Of String, String)
            For Each line As String In cpu.Split(CChar(vbLf))
                Dim p As Integer = line.IndexOf(":"c)
                If p > 0 Then fields(line.Substring(0, p).Trim()) = line.Substring(p + 1).Trim()
            Next
            Dim family As Integer = CInt(Val(fields("cpu family")))
            Dim model As Integer = CInt(Val(fields("model")))
            Dim stepping As Integer = CInt(Val(fields("stepping")))
            Dim eax As Long = stepping Or ((model And &HF) << 4) Or (Math.Min(family, 15) << 8) Or ((model >> 4) << 16) Or (Math.Max(family - 15, 0) << 20)
            Dim names() As String = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}
            Dim flags As New HashSet(Of String)(fields("flags").Split(" "c))
            Dim edx As Long = 0
            For bit As Integer = 0 To 31
                If flags.Contains(names(bit)) Then edx = edx Or (1L << bit)
            Next
            Return edx.ToString("X8") & eax.ToString("X8")
        End Function
    End Class

End Namespace
