''' <summary>
''' The library's short example: first the host keeps its own devices, then a plug-in reads and
''' writes one of them LIVE through the host handle hs.
''' </summary>
Module Program

    Sub Main()
        ' The host: gInHomeSeer holds its one entry, and its devices are in the device list.
        gInHomeSeer = New Collection
        gInHomeSeer.Add("host")

        Dim thermostat As New DeviceClass
        thermostat.HSRef = 1
        thermostat.HSAssociatedDevice_Add(2)
        thermostat.HSAssociatedDevice_Add(3)
        Dim heating As New DeviceClass
        heating.HSRef = 2
        Dim cooling As New DeviceClass
        cooling.HSRef = 3
        For Each dv As DeviceClass In {thermostat, heating, cooling}
            DeviceListSync("K" & dv.HSRef) = dv
        Next

        thermostat.Name(Nothing) = "Thermostat"
        thermostat.Location(Nothing) = "  Hall "
        thermostat.Address(Nothing) = "T1"
        thermostat.Code(Nothing) = "7"
        heating.HSName = "Heating"
        cooling.HSName = "Cooling"
        Console.WriteLine("Changed settings of the thermostat: " & thermostat.ChangedSetting_Process())
        Console.WriteLine("Location """ & thermostat.HSLocation & """, address " & thermostat.HSAddress)

        ' Reading a relationship with the fix on repairs it from the associated devices.
        gParentChildFixEnable = True
        For Each dv As DeviceClass In {thermostat, heating, cooling}
            Console.WriteLine(dv.HSName & " is " & dv.HSRelationship.ToString & ", associated: " & dv.HSAssociatedDevices_List)
        Next
        gParentChildFixEnable = False

        ' A plug-in: gInHomeSeer is empty, and its own DeviceClass works on the host's device 2.
        gInHomeSeer.Clear()
        Dim hs As HomeSeerAPI.IHSApplication = New StandInHost
        Dim mine As New DeviceClass
        mine.HSRef = 2
        Console.WriteLine("Plug-in reads the name: " & mine.Name(hs))
        mine.Name(hs) = "Heating stage"
        mine.Location(hs) = " Basement "
        mine.AssociatedDevice_Add(hs, 3)
        mine.MISC_Set(hs, 2)
        mine.OLD_Values(hs) = "~Off" & Chr(2) & "0" & Chr(1) & "Heating" & Chr(2) & "1...100"

        Dim host As DeviceClass = GetDeviceByRef(2)
        Console.WriteLine("Host's device 2: name " & host.HSName & ", location " & host.HSLocation &
                          ", associated " & host.HSAssociatedDevices_List & ", misc " & host.Misc &
                          ", status at 0: " & host.VSPairs.GetPairByValue(0, HomeSeerAPI.ePairStatusControl.Status).Status &
                          ", status at 50: " & host.VSPairs.GetPairByValue(50, HomeSeerAPI.ePairStatusControl.Status).Status)
        Console.WriteLine("Plug-in reads the name: " & mine.Name(hs) & "; its own object still holds name """ & mine.HSName & """")
    End Sub

End Module
