' Stand-in for the host program, which is not rebuilt here: it answers a plug-in's hs calls over the
' project's own device list (DeviceListSync), applying each value through the device's own HS member.

Public Class StandInHost
    Implements HomeSeerAPI.IHSApplication

    Public Function GetDeviceByRef(ByVal dvRef As Integer) As Object Implements HomeSeerAPI.IHSApplication.GetDeviceByRef
        Return Scheduler.Classes.GetDeviceByRef(dvRef)
    End Function

    Public Sub DeviceProperty_Int(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As Integer) Implements HomeSeerAPI.IHSApplication.DeviceProperty_Int
        Dim dv As Scheduler.Classes.DeviceClass = Scheduler.Classes.GetDeviceByRef(dvRef)
        Select Case prop
            Case HomeSeerAPI.Enums.eDeviceProperty.LinkedDevice : dv.HSLinkedDevice = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Ref : dv.HSRef = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Relationship : dv.HSRelationship = CType(value, HomeSeerAPI.Enums.eRelationship)
            Case HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_Add : dv.HSAssociatedDevice_Add(value)
            Case HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_Remove : dv.HSAssociatedDevice_Remove(value)
            Case HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_ClearAll : dv.HSAssociatedDevice_ClearAll()
        End Select
    End Sub

    Public Sub DeviceProperty_String(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As String) Implements HomeSeerAPI.IHSApplication.DeviceProperty_String
        Dim dv As Scheduler.Classes.DeviceClass = Scheduler.Classes.GetDeviceByRef(dvRef)
        Select Case prop
            Case HomeSeerAPI.Enums.eDeviceProperty.Address : dv.HSAddress = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Attention : dv.HSAttention = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Code : dv.HSCode = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Dev_Type_String : dv.HSDevice_Type_String = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Image : dv.HSImage = value
            Case HomeSeerAPI.Enums.eDeviceProperty.ImageLarge : dv.HSImageLarge = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Interface : dv.HSInterface = value
            Case HomeSeerAPI.Enums.eDeviceProperty.InterfaceInstance : dv.HSInterfaceInstance = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Location : dv.HSLocation = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Location2 : dv.HSLocation2 = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Name : dv.HSName = value
            Case HomeSeerAPI.Enums.eDeviceProperty.OLD_Values : dv.HSOLD_values = value
            Case HomeSeerAPI.Enums.eDeviceProperty.ScaleText : dv.HSScaleText = value
            Case HomeSeerAPI.Enums.eDeviceProperty.ScriptFunc : dv.HSScriptFunc = value
            Case HomeSeerAPI.Enums.eDeviceProperty.ScriptName : dv.HSScriptName = value
            Case HomeSeerAPI.Enums.eDeviceProperty.StringSelected : dv.HSStringSelected = value
            Case HomeSeerAPI.Enums.eDeviceProperty.UserAccess : dv.HSUserAccess = value
            Case HomeSeerAPI.Enums.eDeviceProperty.UserNote : dv.HSUserNote = value
            Case HomeSeerAPI.Enums.eDeviceProperty.VoiceCommand : dv.HSVoiceCommand = value
        End Select
    End Sub

    Public Sub DeviceProperty_StrArray(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As String()) Implements HomeSeerAPI.IHSApplication.DeviceProperty_StrArray
        Dim dv As Scheduler.Classes.DeviceClass = Scheduler.Classes.GetDeviceByRef(dvRef)
        Select Case prop
            Case HomeSeerAPI.Enums.eDeviceProperty.AdditionalDisplayData : dv.HSAdditionalDisplayData = value
            Case HomeSeerAPI.Enums.eDeviceProperty.StringSelected : dv.HSStringSelected = value
        End Select
    End Sub

    Public Sub DeviceProperty_Boolean(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As Boolean) Implements HomeSeerAPI.IHSApplication.DeviceProperty_Boolean
        Dim dv As Scheduler.Classes.DeviceClass = Scheduler.Classes.GetDeviceByRef(dvRef)
        Select Case prop
            Case HomeSeerAPI.Enums.eDeviceProperty.Can_Dim : dv.HSCan_Dim = value
            Case HomeSeerAPI.Enums.eDeviceProperty.Status_Support : dv.HSStatus_Support = value
        End Select
    End Sub

    Public Sub DeviceProperty_Date(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As Date) Implements HomeSeerAPI.IHSApplication.DeviceProperty_Date
        If prop = HomeSeerAPI.Enums.eDeviceProperty.Last_Change Then Scheduler.Classes.GetDeviceByRef(dvRef).HSLast_Change = value
    End Sub

    Public Sub DeviceProperty_DevType(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo) Implements HomeSeerAPI.IHSApplication.DeviceProperty_DevType
        If prop = HomeSeerAPI.Enums.eDeviceProperty.DeviceType Then Scheduler.Classes.GetDeviceByRef(dvRef).HSDeviceType = value
    End Sub

    Public Sub DeviceProperty_PlugData(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As HomeSeerAPI.PlugExtraData.clsPlugExtraData) Implements HomeSeerAPI.IHSApplication.DeviceProperty_PlugData
        If prop = HomeSeerAPI.Enums.eDeviceProperty.PlugExtraData Then Scheduler.Classes.GetDeviceByRef(dvRef).HSPlugExtraData = value
    End Sub

    Public Sub DeviceProperty_dvMISC(ByVal dvRef As Integer, ByVal prop As HomeSeerAPI.Enums.eDeviceProperty, ByVal value As HomeSeerAPI.Enums.dvMISC) Implements HomeSeerAPI.IHSApplication.DeviceProperty_dvMISC
        Dim dv As Scheduler.Classes.DeviceClass = Scheduler.Classes.GetDeviceByRef(dvRef)
        Select Case prop
            Case HomeSeerAPI.Enums.eDeviceProperty.MISC_Set : dv.dvMISC_Set(value)
            Case HomeSeerAPI.Enums.eDeviceProperty.MISC_Clear : dv.dvMISC_Clear(value)
        End Select
    End Sub

End Class
