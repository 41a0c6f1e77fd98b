''' <summary>
''' Exercises DeviceClass on the host side, where the X(hs) members called with Nothing act on the
''' object's own fields. It covers the changed-setting record, address and code joining, associated
''' devices, Misc bit flags, status graphics, legacy value text and default objects. xUnit builds a
''' new instance for each Fact, so AsHost in the constructor runs before every test. Sorted, Graphic
''' and RangeGraphic only build inputs and normalise output. Some tests set process-wide flags from
''' Globals, such as gStartingUp, directly.
''' </summary>
Public Class HostSideTests

    Public Sub New()
        AsHost()
    End Sub

    ''' <summary>
    ''' Sorts the comma-separated names so the assertion holds whatever order ChangedSetting_Process
    ''' reports them in; for example, "Name,Code" becomes "Code,Name".
    ''' </summary>
    Private Shared Function Sorted(ByVal names As String) As String
        Return String.Join(",", names.Split(","c).OrderBy(Function(n) n))
    End Function

    <Fact>
    Public Sub SettingsAreKeptAndChangedNamesReported()
        Dim dv As New DeviceClass
        dv.Name(Nothing) = "Lamp"
        dv.Location(Nothing) = "  Kitchen "
        dv.Address(Nothing) = "A1"
        ' Code is set through HSCode rather than Code(Nothing), yet the count below is still 4 and
        ' includes Code, so both routes record the change.
        dv.HSCode = "5"

        Assert.Equal("Lamp", dv.HSName)
        ' Location reads back trimmed, so "  Kitchen " becomes "Kitchen".
        Assert.Equal("Kitchen", dv.HSLocation)
        ' Address(Nothing) reads address and code joined by a hyphen: "A1" and "5" give "A1-5".
        Assert.Equal("A1-5", dv.Address(Nothing))
        Assert.Equal(4, dv.ChangedSetting_Count)
        ' Processing returns the recorded names and empties the record, so the count falls from 4
        ' to 0.
        Assert.Equal("Address,Code,Location,Name", Sorted(dv.ChangedSetting_Process()))
        Assert.Equal(0, dv.ChangedSetting_Count)
    End Sub

    <Fact>
    Public Sub ChangedSettingRules()
        Dim dv As New DeviceClass
        dv.HSName = "Lamp"
        ' This empties the record of the first Name change, so the assertions below see only what
        ' follows it.
        dv.ChangedSetting_Process()

        ' Equal text records nothing, where the setter compares.
        dv.HSName = "Lamp"
        ' Location is assigned twice but reported once.
        dv.HSLocation = " Lamp "
        dv.HSLocation = "Lamp"
        Assert.Equal("Location", dv.ChangedSetting_Process())
        ' Some setters record on every assignment, some local X(hs) setters never do.
        dv.HSScriptName = ""
        dv.UserNote(Nothing) = "note"
        dv.ScaleText(Nothing) = "%"
        Assert.Equal("ScriptName", dv.ChangedSetting_Process())
        ' A second call returns "" because the first call emptied the record.
        Assert.Equal("", dv.ChangedSetting_Process())

        ' With SettingChanged_Ignore set, even a real change from Lamp to Desk adds nothing to the
        ' record.
        dv.SettingChanged_Ignore = True
        dv.HSName = "Desk"
        Assert.Equal(0, dv.ChangedSetting_Count)
    End Sub

    <Fact>
    Public Sub AddressAndCodeCombine()
        Dim dv As New DeviceClass
        dv.HSAddress = "A1"
        ' A code of only spaces counts as blank, so HSAddress gives the address alone with no
        ' hyphen; the next two lines show the code alone when the address is blank.
        dv.HSCode = "  "
        Assert.Equal("A1", dv.HSAddress)
        dv.HSAddress = " "
        dv.HSCode = "5"
        Assert.Equal("5", dv.HSAddress)
    End Sub

    <Fact>
    Public Sub AssociatedDevicesAreKeptOnceEach()
        Dim dv As New DeviceClass
        ' Both add routes feed one list. Adding 5 again and adding ref 0 leave it at 5 and 12, in
        ' the order first added.
        dv.AssociatedDevice_Add(Nothing, 5)
        dv.HSAssociatedDevice_Add(12)
        dv.HSAssociatedDevice_Add(5)
        dv.HSAssociatedDevice_Add(0)
        Assert.Equal("5,12", dv.AssociatedDevices_List(Nothing))
        Assert.Equal(2, dv.AssociatedDevices_Count(Nothing))

        dv.AssociatedDevice_Remove(Nothing, 5)
        ' AssociatedDevices(Nothing) returns the refs as an array, here only 12 after 5 is
        ' removed.
        Assert.Equal({12}, dv.AssociatedDevices(Nothing))
        dv.AssociatedDevice_ClearAll(Nothing)
        Assert.Equal(0, dv.HSAssociatedDevices_Count)
        Assert.Equal("", dv.HSAssociatedDevices_List)
    End Sub

    <Fact>
    Public Sub MiscFlagsAreSetCheckedAndCleared()
        Dim dv As New DeviceClass
        ' A fresh device already has the bit 4096 set, and processing empties whatever the record
        ' holds before the flag changes.
        Assert.True(dv.dvMISC_Check(4096))
        dv.ChangedSetting_Process()

        dv.dvMISC_Set(2)
        ' Setting 2 on 4096 gives 4098, and clearing 4096 then leaves 2; the record names Misc
        ' once for both changes.
        Assert.Equal(4098UI, dv.Misc)
        Assert.True(dv.MISC_Check(Nothing, 2))
        dv.MISC_Clear(Nothing, 4096)
        Assert.Equal(2UI, dv.Misc)
        Assert.False(dv.dvMISC_Check(4096))
        Assert.Equal("Misc", dv.ChangedSetting_Process())

        ' Setting a set bit or clearing a clear one changes and records nothing.
        dv.MISC_Set(Nothing, 2)
        dv.dvMISC_Clear(4096)
        Assert.Equal(2UI, dv.Misc)
        Assert.Equal(0, dv.ChangedSetting_Count)
    End Sub

    <Fact>
    Public Sub MiscClearKeepsBit31()
        Dim dv As New DeviceClass
        ' &H80001000 has bit 31 and 4096 set; clearing 4096 must leave &H80000000 with the top bit
        ' intact.
        dv.Misc = &H80001000UI
        dv.dvMISC_Clear(4096)
        Assert.Equal(&H80000000UI, dv.Misc)
    End Sub

    ''' <summary>
    ''' Builds a single-value graphic with only Value and ControlUse filled; the other fields keep
    ''' their defaults.
    ''' </summary>
    Private Shared Function Graphic(ByVal value As Double, ByVal controlUse As Integer) As StatusGraphic
        Dim sg As New StatusGraphic
        sg.Value = value
        sg.ControlUse = controlUse
        Return sg
    End Function

    ''' <summary>
    ''' Value is set to min as well, so every range item also carries a value.
    ''' </summary>
    Private Shared Function RangeGraphic(ByVal min As Double, ByVal max As Double, ByVal controlUse As Integer) As StatusGraphic
        Dim sg As StatusGraphic = Graphic(min, controlUse)
        sg.IsRange = True
        sg.RangeMin = min
        sg.RangeMax = max
        Return sg
    End Function

    <Fact>
    Public Sub StatusGraphicsStartFromTheValueGraphicPairs()
        Dim dv As New DeviceClass
        Dim off As New VGPair With {.PairType = VSVGPairType.SingleValue, .Value = 0, .Graphic = "off.png"}
        Dim dim1 As New VGPair With {.PairType = VSVGPairType.Range, .RangeStart = 1, .RangeEnd = 99, .Graphic = "dim.png"}
        dv.VGPairs.SetValue(off)
        dv.VGPairs.SetValue(dim1)
        ' This pair has the same range, 1...99, as dim1, so SetValue replaces it, and VGPairs
        ' holds two pairs: off and half.png.
        dv.VGPairs.SetValue(New VGPair With {.PairType = VSVGPairType.Range, .RangeStart = 1, .RangeEnd = 99, .Graphic = "half.png"})

        Dim sg As StatusGraphic = Graphic(0, 1)
        sg.Graphic = "dark.png"
        ' The expected result has the 1...99 range first and sg itself second. The stored value 0
        ' entry is dropped and sg is appended, not put in its place.
        dv.UpdateSGPairs(sg)

        Assert.Equal(2, dv.SGPairs.Count)
        Assert.True(dv.SGPairs(0).IsRange)
        Assert.Equal(99, dv.SGPairs(0).RangeMax)
        Assert.Equal("half.png", dv.SGPairs(0).Graphic)
        Assert.Same(sg, dv.SGPairs(1))

        ' A new range is appended; the same range again replaces it.
        dv.UpdateSGPairs(RangeGraphic(100, 100, 3))
        ' 100...100 was appended as the third entry; this call with the same range replaces it, so
        ' the count stays 3 and ControlUse becomes 4.
        dv.UpdateSGPairs(RangeGraphic(100, 100, 4))
        Assert.Equal(3, dv.SGPairs.Count)
        Assert.Equal(4, dv.SGPairs(2).ControlUse)
    End Sub

    <Fact>
    Public Sub ControlUseIsCopiedByValueAndRange()
        Dim dv As New DeviceClass
        ' SGPairs is assigned directly, giving value 0 with ControlUse 1 and range 1...99 with
        ' ControlUse 2 to copy from.
        dv.SGPairs = New List(Of StatusGraphic) From {Graphic(0, 1), RangeGraphic(1, 99, 2)}

        Dim single1 As StatusGraphic = Graphic(0, 0)
        Dim range1 As StatusGraphic = RangeGraphic(1, 99, 0)
        ' Each item takes the ControlUse of the stored graphic of its own kind, so value 0 gets 1
        ' and range 1...99 gets 2.
        dv.UpdateStatusGraphicControlUseForList(New List(Of StatusGraphic) From {single1, range1})
        Assert.Equal(1, single1.ControlUse)
        Assert.Equal(2, range1.ControlUse)

        ' The range collection treats every item as a range, so a single value finds nothing.
        Dim single2 As StatusGraphic = Graphic(0, 0)
        Dim range2 As StatusGraphic = RangeGraphic(1, 99, 0)
        dv.UpdateStatusGraphicControlUseForRangeCollection(New List(Of StatusGraphic) From {single2, range2})
        Assert.Equal(0, single2.ControlUse)
        Assert.Equal(2, range2.ControlUse)

        Dim other As StatusGraphic = Graphic(5, 0)
        ' No stored graphic has value 5 or range 1...50, so neither call changes other and its
        ' ControlUse stays 0.
        dv.UpdateStatusGraphicControlUseByValue(5, other)
        dv.UpdateStatusGraphicControlUseByRange(1, 50, other)
        Assert.Equal(0, other.ControlUse)
    End Sub

    <Fact>
    Public Sub StatusGraphicsAreDeletedAndCleared()
        Dim dv As New DeviceClass
        Dim keep As StatusGraphic = RangeGraphic(0, 50, 0)
        ' The list holds ranges 0...10 and 0...50, then values 0 and 7.
        dv.SGPairs = New List(Of StatusGraphic) From {RangeGraphic(0, 10, 0), keep, Graphic(0, 0), Graphic(7, 0)}

        ' Deleting by range start 0 removes only the first matching range, 0...10, and leaves keep
        ' and the value 0 graphic; deleting value 7 removes that value.
        dv.DeleteStatusGraphicByRange(0)
        dv.DeleteStatusGraphicByValue(7)
        Assert.Equal(2, dv.SGPairs.Count)
        Assert.Same(keep, dv.SGPairs(0))

        Dim list As List(Of StatusGraphic) = dv.SGPairs
        ' ClearStatusGraphics empties the same list object, so the reference taken before the call
        ' is empty too.
        dv.ClearStatusGraphics()
        Assert.Empty(list)
    End Sub

    <Fact>
    Public Sub LegacyValuesBecomeValueStatusPairs()
        Dim dv As New DeviceClass
        ' Entries split on Chr(1), and text from value on Chr(2). The lookups show that ~ makes a
        ' Status pair, * a Control pair and no mark a pair answering both kinds. Surrounding
        ' spaces are trimmed, the empty entry does not stop later ones, and "1...99" becomes the
        ' range 1 to 99.
        dv.OLD_Values(Nothing) = " ~Off" & Chr(2) & "0" & Chr(1) & "*Turn on" & Chr(2) & " 100 " & Chr(1) & Chr(1) & "Dim" & Chr(2) & "1...99"

        Assert.Equal("Off", dv.VSPairs.GetPairByValue(0, ePairStatusControl.Status).Status)
        Assert.Null(dv.VSPairs.GetPairByValue(0, ePairStatusControl.Control))
        Assert.Equal("Turn on", dv.VSPairs.GetPairByValue(100, ePairStatusControl.Control).Status)
        Dim range As VSPair = dv.VSPairs.GetPairByValue(50, ePairStatusControl.Control)
        Assert.Equal("Dim", range.Status)
        Assert.Equal(VSVGPairType.Range, range.PairType)
        Assert.Equal(1, range.RangeStart)
        Assert.Equal(99, range.RangeEnd)
        Assert.Same(range, dv.VSPairs.GetPairByValue(99, ePairStatusControl.Status))
        Assert.Null(dv.VSPairs.GetPairByValue(100, ePairStatusControl.Status))

        ' The same kind and value again replaces the stored pair; empty text keeps them all.
        dv.HSOLD_values = "~Closed" & Chr(2) & "0"
        dv.HSOLD_values = ""
        Assert.Equal("Closed", dv.VSPairs.GetPairByValue(0, ePairStatusControl.Status).Status)
        Assert.Equal("Dim", dv.VSPairs.GetPairByValue(1, ePairStatusControl.Status).Status)
    End Sub

    <Fact>
    Public Sub LargeImageFillsABlankSmallImageAfterStartUp()
        Dim dv As New DeviceClass
        ' Outside start-up, a blank small image takes the large one; once set, a later large image
        ' leaves it as it is.
        dv.HSImageLarge = "lamp.png"
        Assert.Equal("lamp.png", dv.HSImage)
        dv.HSImageLarge = "lamp2.png"
        Assert.Equal("lamp.png", dv.HSImage)

        ' While gStartingUp is True, the small image stays blank.
        gStartingUp = True
        Dim loading As New DeviceClass
        loading.HSImageLarge = "fan.png"
        Assert.Equal("", loading.HSImage)
    End Sub

    <Fact>
    Public Sub DeviceTypePlugDataAndButtonScriptsHaveDefaults()
        Dim dv As New DeviceClass
        ' A new device already holds a DeviceTypeInfo whose API is No_API.
        Assert.Equal(HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo.eDeviceAPI.No_API, dv.HSDeviceType.Device_API)
        Dim info As New HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
        dv.DeviceType_Set(Nothing) = info
        Assert.Same(info, dv.DeviceType_Get(Nothing))
        ' Only checks that info is no longer held after assigning Nothing.
        dv.DeviceType_Set(Nothing) = Nothing
        Assert.NotSame(info, dv.HSDeviceType)

        Dim data As New HomeSeerAPI.PlugExtraData.clsPlugExtraData
        ' PlugExtraData_Get gives an object even before one is set.
        Assert.NotNull(dv.PlugExtraData_Get(Nothing))
        dv.PlugExtraData_Set(Nothing) = data
        Assert.Same(data, dv.HSPlugExtraData)

        dv.ButtonScripts.Add("On", "on.vb")
        Assert.Equal(1, dv.ButtonScriptsCount)
        ' Setting ButtonScripts to Nothing makes the count 0.
        dv.ButtonScripts = Nothing
        Assert.Equal(0, dv.ButtonScriptsCount)
    End Sub

End Class
