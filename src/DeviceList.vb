''' <summary>
''' The host's device list.
''' </summary>
Public Module DeviceList

    Public Enum DeviceList_Request
        Get_Enumerator
    End Enum

    ''' <summary>
    ''' The devices, keyed "K" &amp; ref.
    ''' </summary>
    Public DeviceListSync As Hashtable = Hashtable.Synchronized(New Hashtable)

    ''' <summary>
    ''' Returns the listed device with this ref, or Nothing when the list lacks it.
    ''' </summary>
    Public Function GetDeviceByRef(ByVal ref As Integer) As DeviceClass
        Return CType(DeviceListSync("K" & ref.ToString), DeviceClass)
    End Function

    Public Function DV_Request(ByVal request As DeviceList_Request) As clsDeviceEnumeration
        Return New clsDeviceEnumeration(DeviceListSync.Values)
    End Function

End Module

''' <summary>
''' Gives the devices that were listed when it was made, one by one in the order of their refs.
''' </summary>
Public Class clsDeviceEnumeration

    Private mvarDevices As New List(Of DeviceClass)
    Private mvarIndex As Integer = 0

    Public Sub New(ByVal devices As ICollection)
        mvarDevices.AddRange(devices.Cast(Of DeviceClass))
        mvarDevices.Sort(Function(a, b) a.HSRef.CompareTo(b.HSRef))
    End Sub

    ''' <summary>
    ''' True once every device was given, at once for an empty list.
    ''' </summary>
    Public ReadOnly Property Finished() As Boolean
        Get
            Return mvarIndex >= mvarDevices.Count
        End Get
    End Property

    Public Function GetNext() As DeviceClass
        If Finished Then Return Nothing
        mvarIndex += 1
        Return mvarDevices(mvarIndex - 1)
    End Function

End Class
