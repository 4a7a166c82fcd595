' Stand-in for the System.Management (WMI) members that Encryption64.GetPID calls, for this
' project's runs and tests under Mono (no WMI there). Answers Win32_Processor.ProcessorID from
' /proc/cpuinfo, read once: x86 = CPUID leaf 1 EDX (from flags) + EAX (family/model/stepping);
' Arm = main id register (implementer/variant/architecture/part/revision); 16 hex digits.
Namespace Global.System.Management
    Public Class ManagementObjectSearcher
        Private ReadOnly q As String
        Public Sub New(ByVal queryString As String)
            q = queryString
        End Sub
        ''' <summary>
        ''' Returns an array with a single object and throws for any query not naming
        ''' Win32_Processor. System.Management returns a ManagementObjectCollection for any valid
        ''' WQL query.
        ''' </summary>
        Public Function [Get]() As ManagementObject()
            If q.IndexOf("Win32_Processor", StringComparison.OrdinalIgnoreCase) < 0 Then Throw New NotSupportedException(q)
            Return New ManagementObject() {New ManagementObject()}
        End Function
    End Class

    Public Class ManagementObject
        Private Shared pid As String
        Private Shared ReadOnly EdxBits As String() = "fpu vme de pse tsc msr pae mce cx8 apic - sep mtrr pge mca cmov pat pse36 pn clflush - dts acpi mmx fxsr sse sse2 ss ht tm ia64 pbe".Split(" "c)

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            If Not propertyName.Equals("ProcessorID", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException(propertyName)
            If pid Is Nothing Then pid = ReadPid()
            Return pid
        End Function

        Private Shared Function ReadPid() As String
            Dim f As New Dictionary(Of String, String)
            For Each line As String In IO.File.ReadAllLines("/proc/cpuinfo")
                If line.Trim() = "" AndAlso f.Count > 0 Then Exit For ' first processor only
                Dim i As Integer = line.IndexOf(":"c)
                If i > 0 Then f(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
            Next
            If f.ContainsKey("cpu family") Then
                Dim fam As Long = f("cpu family"), model As Long = f("model"), eax As Long = f("stepping"), edx As Long
                eax = eax Or ((model And 15) << 4) Or ((model >> 4) << 16) Or (Math.Min(fam, 15) << 8) Or (Math.Max(fam - 15, 0) << 20)
                Dim flags As String() = f("flags").Split(" "c)
                For bit As Integer = 0 To 31
                    If Array.IndexOf(flags, EdxBits(bit)) >= 0 Then edx = edx Or (1L << bit)
                Next
                Return edx.ToString("X8") & eax.ToString("X8")
            End If
            Dim arch As Long = f("CPU architecture")
            If arch >= 7 Then arch = 15 ' as the register shows Armv7 and later
            Return ((H(f("CPU implementer")) << 24) Or (H(f("CPU variant")) << 20) Or (arch << 16) Or (H(f("CPU part")) << 4) Or CLng(f("CPU revision"))).ToString("X16")
        End Function

        Private Shared Function H(ByVal s As String) As Long
            Return Convert.ToInt64(s, 16)
        End Function
    End Class
End Namespace
