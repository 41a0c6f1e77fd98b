Namespace Global.Scheduler.Util.Devices

    Public Module Graphics

        ''' <summary>
        ''' One StatusGraphic for each value/graphic pair of dv, with its value or range and its graphic.
        ''' </summary>
        Public Function GetStatusGraphicCollection(ByVal dv As Classes.DeviceClass) As List(Of HomeSeer.PluginSdk.Devices.StatusGraphic)
            Dim list As New List(Of HomeSeer.PluginSdk.Devices.StatusGraphic)
            For Each vg As HomeSeerAPI.VSVGPairs.VGPair In dv.VGPairs.Pairs
                Dim sg As New HomeSeer.PluginSdk.Devices.StatusGraphic
                sg.IsRange = (vg.PairType = HomeSeerAPI.VSVGPairs.VSVGPairType.Range)
                sg.Value = vg.Value
                sg.RangeMin = vg.RangeStart
                sg.RangeMax = vg.RangeEnd
                sg.Graphic = vg.Graphic
                list.Add(sg)
            Next
            Return list
        End Function

    End Module

End Namespace

Namespace Model.Devices

    ''' <summary>
    ''' The type of display a device has at a given time.
    ''' </summary>
    Public Enum PriorityDisplayType
        DISPLAY_NORMAL
    End Enum

End Namespace
