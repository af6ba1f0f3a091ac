' Stand-in for the USB library CyUSB (not to be had): one attached programmer. There is no
' hot-plug here; Remove and Attach raise the events when a caller asks for them.
Namespace CyUSB
    Public Class CyConst
        Public Const DEVICES_CYUSB As Byte = 1
    End Class
    Public Class USBDevice
        Public Property USBAddress As Byte = 1
    End Class
    Public Class USBDeviceList
        Public Event DeviceAttached As EventHandler
        Public Event DeviceRemoved As EventHandler
        Private ReadOnly mDevices As New List(Of USBDevice) From {New USBDevice}
        Public Sub New(ByVal deviceMask As Byte)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return mDevices.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As USBDevice
            Get
                Return mDevices(index)
            End Get
        End Property
        Public Sub Remove()
            mDevices.Clear()
            RaiseEvent DeviceRemoved(Me, EventArgs.Empty)
        End Sub
        Public Sub Attach()
            If mDevices.Count = 0 Then mDevices.Add(New USBDevice)
            RaiseEvent DeviceAttached(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
