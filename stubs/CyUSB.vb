' Stand-in for the USB library CyUSB (not to be had): one programmer on the bus, seen by every
' device list. There is no hot-plug here; Remove and Attach take the programmer off the bus and
' put it back, and raise the events, when a caller asks for them.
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
        Private Shared ReadOnly mLists As New List(Of USBDeviceList)
        Private Shared mAttached As Boolean = True
        Public Sub New(ByVal deviceMask As Byte)
            mLists.Add(Me)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return If(mAttached, 1, 0)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As USBDevice
            Get
                Return New USBDevice
            End Get
        End Property
        Private Sub Raise(ByVal attached As Boolean)
            If attached Then RaiseEvent DeviceAttached(Me, EventArgs.Empty) Else RaiseEvent DeviceRemoved(Me, EventArgs.Empty)
        End Sub
        Public Shared Sub Remove()
            Plug(False)
        End Sub
        Public Shared Sub Attach()
            Plug(True)
        End Sub
        Private Shared Sub Plug(ByVal attached As Boolean)
            mAttached = attached
            For Each l As USBDeviceList In mLists.ToArray
                l.Raise(attached)
            Next
        End Sub
    End Class
End Namespace
