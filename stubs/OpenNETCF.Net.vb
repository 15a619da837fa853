' Stand-in for OpenNETCF.Net, the handheld's network adapter list. It hands on to
' System.Net.NetworkInformation, so it lists this machine's real Ethernet and wireless interfaces.
Namespace OpenNETCF.Net

    Public Enum AdapterType
        Ethernet
        Wireless
    End Enum

    Public Class Adapter
        Public ReadOnly Property MacAddress As Byte()
        Public ReadOnly Property CurrentIpAddress As System.Net.IPAddress
        Public ReadOnly Property Type As AdapterType

        Friend Sub New(ByVal p_oInterface As System.Net.NetworkInformation.NetworkInterface, ByVal p_eType As AdapterType)
            MacAddress = p_oInterface.GetPhysicalAddress().GetAddressBytes()
            CurrentIpAddress = System.Net.IPAddress.Any
            For Each oAddress As System.Net.NetworkInformation.UnicastIPAddressInformation In p_oInterface.GetIPProperties().UnicastAddresses
                If oAddress.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    CurrentIpAddress = oAddress.Address
                    Exit For
                End If
            Next
            Type = p_eType
        End Sub
    End Class

    Public Class AdapterCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Adapter)

        Friend Sub New(ByVal p_oAdapters As IList(Of Adapter))
            MyBase.New(p_oAdapters)
        End Sub
    End Class

    Public Class Networking
        ''' <summary>
        ''' Only Ethernet and wireless interfaces are adapters; loopback and the rest are left out.
        ''' </summary>
        Public Shared Function GetAdapters() As AdapterCollection
            Dim oAdapters As New List(Of Adapter)
            Try
                For Each oInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                    Select Case oInterface.NetworkInterfaceType
                        Case System.Net.NetworkInformation.NetworkInterfaceType.Ethernet
                            oAdapters.Add(New Adapter(oInterface, AdapterType.Ethernet))
                        Case System.Net.NetworkInformation.NetworkInterfaceType.Wireless80211
                            oAdapters.Add(New Adapter(oInterface, AdapterType.Wireless))
                    End Select
                Next
            Catch ex As Exception
                Throw New Exception("GetAdapters() unable to complete operation.", ex)
            End Try
            Return New AdapterCollection(oAdapters)
        End Function
    End Class

End Namespace
