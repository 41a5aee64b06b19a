' Stands in for the type library of the network-table ActiveX control, which can't be had here
' (no COM): the result codes and the table names that Form1 uses.
Namespace SKSYSTEMINFOLib

    Public Enum NRESULT
        NR_OK = 0
        ''' <summary>Not an error: the table came back without rows.</summary>
        NR_EMPTY = 1
    End Enum

    Public Interface ISystemInfo

        ''' <summary>The tables that the control reads.</summary>
        Enum EISystemInfo
            eSKAddressTranslationTable
            eSKICMP
            eSKInterfaces
            eSKIPAddressTable
            eSKIP
            eSKIPRoutingTable
            eSKTCPConnectionTable
            eSKTCP
            eSKUDPConnectionTable
            eSKUDP
        End Enum
    End Interface
End Namespace
