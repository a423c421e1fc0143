' Stand-in for WMI (System.Management): the class Win32_NetworkAdapterConfiguration read from this
' machine's network adapters (NetworkInterface), loopback left out.

Namespace System.Management

    Public Class ManagementClass
        Implements IDisposable
        Private ReadOnly path As String

        Public Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>One object per network adapter but loopback, with IPEnabled and MacAddress.</summary>
        Public Function GetInstances() As ManagementObjectCollection
            ' Only this class is served; the real ManagementClass reads any WMI class path.
            If path <> "Win32_NetworkAdapterConfiguration" Then Throw New NotSupportedException(path)
            Dim items As New List(Of ManagementObject)
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
                Dim ipv4 As Boolean = nic.GetIPProperties().UnicastAddresses.Any(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork)
                Dim mac As String = String.Join(":", nic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                Dim item As New ManagementObject
                item.values("IPEnabled") = nic.OperationalStatus = OperationalStatus.Up AndAlso ipv4
                item.values("MacAddress") = mac
                items.Add(item)
            Next
            Return New ManagementObjectCollection(items)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits ObjectModel.ReadOnlyCollection(Of ManagementObject)
        Friend Sub New(items As IList(Of ManagementObject))
            MyBase.New(items)
        End Sub
    End Class

    Public Class ManagementObject
        Friend ReadOnly values As New Dictionary(Of String, Object)
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' An unknown property name throws KeyNotFoundException here, where the real
                ' indexer throws ManagementException.
                Return values(propertyName)
            End Get
        End Property
    End Class

End Namespace
