' The globals are process-wide, so no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestHost

    ''' <summary>
    ''' Host mode: gInHomeSeer holds its one entry, the device list is empty, no repair, not starting up.
    ''' </summary>
    Sub AsHost()
        gInHomeSeer = New Collection
        gInHomeSeer.Add("host")
        DeviceListSync.Clear()
        gParentChildFixEnable = False
        gStartingUp = False
    End Sub

    ''' <summary>
    ''' A device with this ref, relationship and associated devices, put in the device list. With no
    ''' associated devices its list stays Nothing, as on a new device.
    ''' </summary>
    Function AddDevice(ByVal ref As Integer, ByVal rel As eRelationship, ParamArray assoc() As Integer) As DeviceClass
        Dim dv As New DeviceClass
        dv.HSRef = ref
        dv.HSName = "D" & ref
        dv.HSRelationshipRaw = rel
        For Each a As Integer In assoc
            dv.HSAssociatedDevice_Add(a)
        Next
        DeviceListSync("K" & ref) = dv
        Return dv
    End Function

    ''' <summary>
    ''' Reads dv's relationship with the fix on and returns what it wrote to the console.
    ''' </summary>
    Function Repair(ByVal dv As DeviceClass) As String
        Dim before As IO.TextWriter = Console.Out
        Dim writer As New IO.StringWriter
        Console.SetOut(writer)
        gParentChildFixEnable = True
        Try
            Dim rel As eRelationship = dv.HSRelationship
        Finally
            gParentChildFixEnable = False
            Console.SetOut(before)
        End Try
        Return writer.ToString
    End Function

End Module
