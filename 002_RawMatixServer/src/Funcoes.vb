Imports System.Net.NetworkInformation

Public Class Funcoes
    ''' <summary>
    ''' MAC address of this machine's first working network adapter, e.g. 02FC00000001. It is the
    ''' key of the user's licence; loopback adapters are skipped.
    ''' </summary>
    Public Shared Function getMacAddress() As String
        For Each adaptador As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If adaptador.OperationalStatus = OperationalStatus.Up AndAlso
               adaptador.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                Return adaptador.GetPhysicalAddress().ToString()
            End If
        Next
        Return String.Empty
    End Function
End Class

''' <summary>
''' This machine's MAC address as the add-in reads it.
''' </summary>
Public Class Class_Funcoes
    Public ReadOnly Property NumeroMAC As String = Funcoes.getMacAddress()
End Class
