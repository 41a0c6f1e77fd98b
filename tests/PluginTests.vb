''' <summary>
''' Checks DeviceClass from the plug-in side, where gInHomeSeer is empty and the X(hs) members reach
''' the host's device through StandInHost. xUnit runs the constructor afresh before each Fact. The
''' tests show that writes through hs land on the host's device while the plug-in's own object keeps
''' its values. Reads fall back to the object's own fields when the host has no device with the ref,
''' and writes with hs Nothing are dropped.
''' </summary>
Public Class PluginTests

    Private ReadOnly hs As IHSApplication = New StandInHost
    Private ReadOnly host As DeviceClass

    ''' <summary>
    ''' The host's device 5 is in its device list; the plug-in side has gInHomeSeer empty.
    ''' </summary>
    Public Sub New()
        AsHost()
        host = AddDevice(5, eRelationship.Standalone)
        host.HSName = "Lamp"
        ' Emptying gInHomeSeer only after the host device is made lets the X(hs) members below
        ' take the plug-in path through hs.
        gInHomeSeer.Clear()
    End Sub

    <Fact>
    Public Sub PluginReadsAndWritesTheHostsDeviceLive()
        Dim mine As New DeviceClass
        mine.HSRef = 5
        ' mine has no name of its own, so Name(hs) fetches the name of the host's device 5.
        Assert.Equal("Lamp", mine.Name(hs))

        mine.Name(hs) = "Desk lamp"
        mine.Location(hs) = " Study "
        mine.AssociatedDevice_Add(hs, 9)
        mine.MISC_Set(hs, 2)
        mine.OLD_Values(hs) = "Off" & Chr(2) & "0"
        mine.StringSelected(hs) = {"a", "b"}

        Assert.Equal("Desk lamp", mine.Name(hs))
        Assert.Equal("Study", host.HSLocation)
        Assert.Equal(1, mine.AssociatedDevices_Count(hs))
        Assert.Equal(4098UI, host.Misc)
        Assert.Equal("Off", host.VSPairs.GetPairByValue(0, ePairStatusControl.Status).Status)
        Assert.Equal({"a", "b"}, CType(host.HSStringSelected, String()))
        ' The plug-in's own object keeps what it held.
        Assert.Equal("", mine.HSName)
        Assert.Equal("", mine.HSLocation)
        ' The host's Misc is 4098 (4096 plus 2), while mine keeps its starting 4096.
        Assert.Equal(4096UI, mine.Misc)
        Assert.Null(mine.HSStringSelected)
    End Sub

    <Fact>
    Public Sub ReadFallsBackToOwnFieldsWhereTheHostHasNoDevice()
        Dim mine As New DeviceClass
        mine.HSName = "Own"
        Assert.Equal("Own", mine.Name(hs))

        mine.HSRef = 99
        ' Ref 99 is not in the host list, so Name(hs) falls back to the own field, but
        ' AssociatedDevices_Count(hs) gives -1, against 0 when read locally.
        Assert.Equal("Own", mine.Name(hs))
        Assert.Equal(-1, mine.AssociatedDevices_Count(hs))
        Assert.Equal(0, mine.AssociatedDevices_Count(Nothing))
    End Sub

    <Fact>
    Public Sub WriteWithoutHostIsDropped()
        Dim mine As New DeviceClass
        mine.HSRef = 5
        ' With hs Nothing on the plug-in side, neither mine nor the host's device 5 changes.
        mine.Name(Nothing) = "Other"
        mine.AssociatedDevice_Add(Nothing, 3)
        Assert.Equal("", mine.HSName)
        Assert.Equal(0, mine.HSAssociatedDevices_Count)
        Assert.Equal("Lamp", host.HSName)
    End Sub

End Class
