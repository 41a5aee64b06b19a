' Stands in for the network-table ActiveX control, which can't be had here (no COM): a plain
' Windows Forms control whose methods read this machine's own network tables.
Namespace AxSKSYSTEMINFOLib

    ''' <summary>
    ''' Each Get…Info method fills table with a two-dimensional array, rows on dimension 1 and
    ''' columns on dimension 2, and returns NR_OK, or NR_EMPTY where the table has no rows.
    ''' </summary>
    Public Class AxSKSystemInfo
        Inherits System.Windows.Forms.Control
        Implements ISupportInitialize

        ''' <summary>The designer restores the ActiveX state here; this control keeps none.</summary>
        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The ARP table: IP address, physical address, interface.</summary>
        Public Function GetAddressTranslationTableInfo(ByRef table As Object) As Integer
            Return ToTable((From f In ProcRows("/proc/net/arp") Select New Object() {f(0), f(3), f(5)}), table)
        End Function

        Public Function GetIcmpInfo(ByRef table As Object) As Integer
            Return ToTable(NameValues(IPGlobalProperties.GetIPGlobalProperties().GetIcmpV4Statistics()), table)
        End Function

        ''' <summary>Name, type, status, physical address, bytes received and sent.</summary>
        Public Function GetInterfacesTableInfo(ByRef table As Object) As Integer
            Return ToTable((From nic In NetworkInterface.GetAllNetworkInterfaces()
                           Let s = nic.GetIPv4Statistics()
                           Select New Object() {nic.Name, nic.NetworkInterfaceType.ToString(), nic.OperationalStatus.ToString(),
                                                nic.GetPhysicalAddress().ToString(), s.BytesReceived, s.BytesSent}), table)
        End Function

        ''' <summary>Address, mask, interface of each IPv4 unicast address.</summary>
        Public Function GetIpAddressTableInfo(ByRef table As Object) As Integer
            Return ToTable((From nic In NetworkInterface.GetAllNetworkInterfaces(), a In nic.GetIPProperties().UnicastAddresses
                           Where a.Address.AddressFamily = AddressFamily.InterNetwork
                           Select New Object() {a.Address.ToString(), a.IPv4Mask.ToString(), nic.Name}), table)
        End Function

        Public Function GetIpInfo(ByRef table As Object) As Integer
            Return ToTable(NameValues(IPGlobalProperties.GetIPGlobalProperties().GetIPv4GlobalStatistics()), table)
        End Function

        ''' <summary>Destination, mask, gateway, interface, metric of each route.</summary>
        Public Function GetIpRoutingTableInfo(ByRef table As Object) As Integer
            Return ToTable((From f In ProcRows("/proc/net/route")
                           Select New Object() {Dotted(f(1)), Dotted(f(7)), Dotted(f(2)), f(0), f(6)}), table)
        End Function

        ''' <summary>Local address and port, remote address and port, state.</summary>
        Public Function GetTcpConnectTableInfo(ByRef table As Object) As Integer
            Return ToTable((From c In IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpConnections()
                           Select New Object() {c.LocalEndPoint.Address.ToString(), c.LocalEndPoint.Port,
                                                c.RemoteEndPoint.Address.ToString(), c.RemoteEndPoint.Port, c.State.ToString()}), table)
        End Function

        Public Function GetTcpInfo(ByRef table As Object) As Integer
            Return ToTable(NameValues(IPGlobalProperties.GetIPGlobalProperties().GetTcpIPv4Statistics()), table)
        End Function

        ''' <summary>Local address and port of each UDP listener.</summary>
        Public Function GetUdpConnectTableInfo(ByRef table As Object) As Integer
            Return ToTable((From ep In IPGlobalProperties.GetIPGlobalProperties().GetActiveUdpListeners()
                           Select New Object() {ep.Address.ToString(), ep.Port}), table)
        End Function

        Public Function GetUdpInfo(ByRef table As Object) As Integer
            Return ToTable(NameValues(IPGlobalProperties.GetIPGlobalProperties().GetUdpIPv4Statistics()), table)
        End Function

        ''' <summary>Puts the rows into the two-dimensional array that the methods hand back.</summary>
        Private Shared Function ToTable(ByVal rows As IEnumerable(Of Object()), ByRef table As Object) As Integer
            Dim list As Object()() = rows.ToArray()
            If list.Length = 0 Then Return NRESULT.NR_EMPTY
            Dim result(list.Length - 1, list(0).Length - 1) As Object
            For nRow As Integer = 0 To list.Length - 1
                For nColumn As Integer = 0 To list(0).Length - 1
                    result(nRow, nColumn) = list(nRow)(nColumn)
                Next
            Next
            table = result
            Return NRESULT.NR_OK
        End Function

        ''' <summary>One name/value row per property of a statistics object.</summary>
        Private Shared Function NameValues(ByVal stats As Object) As IEnumerable(Of Object())
            Return From p In stats.GetType().GetProperties() Select New Object() {p.Name, p.GetValue(stats, Nothing)}
        End Function

        ''' <summary>The lines of a /proc/net table after its header, split at blanks.</summary>
        Private Shared Function ProcRows(ByVal path As String) As IEnumerable(Of String())
            Return From line In File.ReadAllLines(path).Skip(1)
                   Select line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>A /proc/net/route address, hex in the machine's byte order, shown dotted.</summary>
        Private Shared Function Dotted(ByVal hex As String) As String
            Return New IPAddress(Convert.ToInt64(hex, 16)).ToString()
        End Function
    End Class
End Namespace
