' Stand-in for Windows' WMI (System.Management) on Linux: answers the four queries
' that ZoneDial_Licensing.GetVolumeSerialNumber asks, from this machine's own files.

Namespace System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly queryString As String

        Public Sub New(ByVal queryString As String)
            Me.queryString = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim rows As New ManagementObjectCollection
            ' Only the class name after " from " is read, and any WHERE clause is ignored, unlike
            ' WMI, which filters the rows by it.
            Dim wmiClass As String = queryString.Substring(queryString.IndexOf(" from ", StringComparison.OrdinalIgnoreCase) + 6).Trim().Split(" "c)(0)
            ' Any class other than these four yields an empty collection here, whereas WMI reports
            ' an invalid class.
            Select Case wmiClass.ToLowerInvariant()
                Case "win32_logicaldisk"
                    ' C: stands for the volume mounted at "/"; its serial comes from the device number.
                    For Each line As String In File.ReadAllLines("/proc/self/mountinfo")
                        Dim fields() As String = line.Split(" "c)
                        If fields(4) = "/" Then
                            Dim device() As String = fields(2).Split(":"c)
                            rows.Add("VolumeSerialNumber", String.Format("{0:X4}{1:X4}", CInt(device(0)), CInt(device(1))))
                            Exit For
                        End If
                    Next
                Case "win32_baseboard"
                    Try
                        rows.Add("SerialNumber", File.ReadAllText("/sys/class/dmi/id/board_serial").Trim())
                    Catch ex As IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                Case "win32_operatingsystem"
                    rows.Add("SerialNumber", File.ReadAllText("/etc/machine-id").Trim())
                Case "win32_networkadapterconfiguration"
                    For Each nic As String In Directory.GetDirectories("/sys/class/net")
                        If File.ReadAllText(Path.Combine(nic, "operstate")).Trim() = "up" Then
                            rows.Add("MacAddress", File.ReadAllText(Path.Combine(nic, "address")).Trim().ToUpperInvariant())
                        End If
                    Next
            End Select
            Return rows
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly rows As New List(Of ManagementObject)

        Friend Sub Add(ByVal propertyName As String, ByVal value As Object)
            rows.Add(New ManagementObject(propertyName, value))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return rows.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal propertyName As String, ByVal value As Object)
            properties(propertyName) = value
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                ' An absent property throws KeyNotFoundException here, where System.Management
                ' throws ManagementException.
                Return properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
