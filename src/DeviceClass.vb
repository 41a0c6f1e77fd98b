Imports System.Reflection
Imports HomeSeer.PluginSdk.Devices
Imports System.Collections.Generic

''' <summary>
''' Serializable, so the stored form follows these fields. Renaming or retyping a field changes what
''' can be read back.
''' </summary>
<Serializable()>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class DeviceClass

    Private mvarAddDisplayData() As String
    Private mvarAddress As String = ""
    Private mvarAttention As String = ""
    Private mvarCode As String = ""
    Private mvarRelationship As HomeSeerAPI.Enums.eRelationship = HomeSeerAPI.Enums.eRelationship.Not_Set
    Private mvarAssDevs As List(Of Integer)
    Private mvarbuttons As String = ""
    Private mvarcan_dim As Boolean = False
    Private mvardev_type_string As String = ""
    Private mvarDeviceType As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo = Nothing
    Private mvarDevString As String = ""
    Private mvarDevValue As Double
    Private mvarImage As String = ""
    Private mvarImageLarge As String = ""
    Private mvarinterface As String = ""
    Private mvarInterfaceInstance As String = ""
    Private mvarLastChange As Date = Date.MinValue
    ''' <summary>
    ''' Starts at one day (days, hours, minutes, seconds, milliseconds) rather than zero.
    ''' </summary>
    Private mvarTimeSinceChange As New TimeSpan(1, 0, 0, 0, 0)
    Private mvarlocation As String = ""
    Private mvarlocation2 As String = ""
    Private mvarmisc As UInteger = 0
    Private mvarname As String = ""
    Private mvarNewDevString As String = ""
    Private mvarNewDevValue As Double
    Private mvarNewStringOrValue As Boolean
    Private mvarPlugExtraData As HomeSeerAPI.PlugExtraData.clsPlugExtraData = Nothing
    ''' <summary>
    ''' -1 means no host reference has been assigned yet. GetDev refuses refs below 1.
    ''' </summary>
    Private mvarref As Integer = -1
    Private mvarScaleText As String = ""
    Private mvarSortCode As String = ""
    Private mvarSortString As String = ""
    Private mvarSortTime As String = ""
    Private mvarstatus_support As Boolean
    Private mvarUserNote As String = ""
    Private mvarVGPairs As clsVGPairs = Nothing
    Private mvarSGPairs As List(Of StatusGraphic) = Nothing
    Private mvarVSPairs As clsVSPairs = Nothing
    Private mvarScriptName As String = ""
    Private mvarScriptFunc As String = ""
    Private mvarStringSelected As Object = Nothing
    Private mvarInvalidValue As Boolean = False
    Private mvarUserAccess As String = "Any"
    Private mvarLinkedDevice As Integer
    Private mvarVoiceCommand As String = ""

#Region "New In 3.2"

    ''' <summary>
    ''' The version of data as saved
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarVersion As Double = 3.2

#End Region

    Private mvarDisplayType As Model.Devices.PriorityDisplayType = Model.Devices.PriorityDisplayType.DISPLAY_NORMAL

    ''' <summary>
    ''' Determines the index that is used to next device on the UI onscreen. This is only used for situations to
    ''' move the device to a specific part of the listing.
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarDisplayIndex As Integer

    'when true, use invalidvalue in sort class
    Public InvalidValue As Boolean = False
    Public NEW_InvalidValue As Boolean = False

    ''' <summary>
    ''' Allows us to keep track of button scripts
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarButtonScripts As Hashtable


#Region "Setting Changed Tracking"
    ''' <summary>
    ''' When True, ChangedSetting records nothing, so changes made meanwhile are never reported by
    ''' ChangedSetting_Process.
    ''' </summary>
    Public SettingChanged_Ignore As Boolean = False
    Public SettingChanged_Time As Date
    Private SettingChanged_What As New HashSet(Of String)
    ''' <summary>
    ''' Guards SettingChanged_What for ChangedSetting and ChangedSetting_Process.
    ''' </summary>
    Private SettingsChanged_LockObject As Object = New Object
#End Region

    Public Property HSButtons() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Default Public Property Buttons(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

#Region "Current Device Properties"
    ''' <summary>
    ''' True only when gInHomeSeer exists and holds exactly one entry. Nothing, an empty collection
    ''' or several entries all select the live host path in the property pairs below.
    ''' </summary>
    Private Function Local() As Boolean

        'gInHomeSeer.Count will be 1 if this device is used in homeseer
        If gInHomeSeer Is Nothing Then
            Return False
        ElseIf gInHomeSeer.Count = 1 Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Returns Nothing for refs below 1, a missing hs, or any lookup or cast failure. The live
    ''' getters call a member on the result directly. A Nothing result therefore raises an
    ''' exception, and their Catch turns it into the local field value.
    ''' </summary>
    Private Function GetDev(ByVal dvRef As Integer, ByRef hs As HomeSeerAPI.IHSApplication) As [DeviceClass]
        If dvRef < 1 Then Return Nothing
        If hs Is Nothing Then Return Nothing

        Dim dv As DeviceClass = Nothing
        Dim o As Object = Nothing
        Try
            o = hs.GetDeviceByRef(dvRef)
            If o IsNot Nothing Then
                dv = CType(o, DeviceClass)
            End If
        Catch ex As Exception
            dv = Nothing
        End Try

        Return dv
    End Function

#End Region
    Public Property Version As Double
        Get
            Return mvarVersion
        End Get
        Set(ByVal value As Double)
            mvarVersion = value
        End Set
    End Property
    Public Property HSLinkedDevice As Integer
        Get
            Return mvarLinkedDevice
        End Get
        Set(ByVal value As Integer)
            mvarLinkedDevice = value
        End Set
    End Property
    Public Property LinkedDevice(hs As HomeSeerAPI.IHSApplication) As Integer
        Get
            If Local() Then
                'running in homeseer
                Return mvarLinkedDevice
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarLinkedDevice
                Else
                    Try
                        ' Passes Nothing for hs so the host's copy answers from its own field
                        ' instead of making another host call.
                        Return GetDev(mvarref, hs).LinkedDevice(Nothing)
                    Catch ex As Exception
                        Return mvarLinkedDevice
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As Integer)
            If Local() Then
                'running in homeseer
                mvarLinkedDevice = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Exit Property
                Else
                    ' Remote writes go only to the host, and this object's field keeps its old
                    ' value. When not local and hs is Nothing, the value is dropped without any
                    ' write.
                    hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.LinkedDevice, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the device reference. -1 implies the device is not yet created, 0 is reserved and used by
    ''' HomeSeer, so 0 is considered invalid. So, if this device is just created or not yet assigned a device
    ''' reference then return -1.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSRef As Integer
        Get
            Return mvarref
        End Get
        Set(ByVal Value As Integer)
            ' Unlike Ref(hs) in local mode, this setter records the change.
            mvarref = Value
            ChangedSetting("Ref")
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the device reference. -1 implies the device is not yet created, 0 is reserved and used by
    ''' HomeSeer, so 0 is considered invalid. So, if this device is just created or not yet assigned a device
    ''' reference then return -1.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Ref(ByVal hs As HomeSeerAPI.IHSApplication) As Integer
        Get
            Return mvarref
        End Get
        Set(ByVal value As Integer)
            If Local() Then
                'running in homeseer
                mvarref = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    ' The current mvarref still identifies the device on the host. The local field
                    ' is not updated, so this object keeps addressing the old ref.
                    hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Ref, value)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Voice command for the device. Allows HomeSeer to be able to accept a verbal command
    ''' for us.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSVoiceCommand() As String
        Get
            If mvarVoiceCommand Is Nothing Then mvarVoiceCommand = ""
            Return mvarVoiceCommand
        End Get
        Set(ByVal value As String)
            ' This setter never records a change. VoiceCommand(hs) records one in local mode when
            ' the text differs.
            If value Is Nothing Then
                mvarVoiceCommand = ""
            Else
                mvarVoiceCommand = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Voice command for the device. Allows HomeSeer to be able to accept a verbal command
    ''' for us.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VoiceCommand(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSVoiceCommand
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarVoiceCommand Is Nothing Then mvarVoiceCommand = ""
                    Return mvarVoiceCommand
                Else
                    Try
                        Return GetDev(mvarref, hs).VoiceCommand(Nothing)
                    Catch ex As Exception
                        If mvarVoiceCommand Is Nothing Then mvarVoiceCommand = ""
                        Return mvarVoiceCommand
                    End Try
                End If
            End If

        End Get
        Set(value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarVoiceCommand <> value Then
                    mvarVoiceCommand = value
                    ChangedSetting("VoiceCommand")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.VoiceCommand, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the device attention string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSAttention() As String
        Get
            If mvarAttention Is Nothing Then mvarAttention = ""
            Return mvarAttention
        End Get
        Set(ByVal value As String)
            ' This setter never records a change. Attention(hs) records one in local mode when the
            ' text differs.
            If value Is Nothing Then
                mvarAttention = ""
            Else
                mvarAttention = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Get or set the device attention string
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Attention(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSAttention
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarAttention Is Nothing Then mvarAttention = ""
                    Return mvarAttention
                Else
                    Try
                        Return GetDev(mvarref, hs).Attention(Nothing)
                    Catch ex As Exception
                        If mvarAttention Is Nothing Then mvarAttention = ""
                        Return mvarAttention
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            If Local() Then
                'running in homeseer
                If mvarAttention <> value Then
                    mvarAttention = value
                    ChangedSetting("Attention")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Attention, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets additional data to be displayed about the device on the devices screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks> The additional data property provides a string array of what can be ANYTHING.
    ''' Homeseer provides no formatting and the interfaces are expected
    ''' to display the array using a list style format.</remarks>
    Public Property HSAdditionalDisplayData() As String()
        Get
            Return mvarAddDisplayData
        End Get
        Set(ByVal Value As String())
            mvarAddDisplayData = Value
            ChangedSetting("AdditionalDisplayData")
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets additional data to be displayed about the device on the devices screen
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks> The additional data property provides a string array of what can be ANYTHING.
    ''' Homeseer provides no formatting and the interfaces are expected
    ''' to display the array using a list style format.</remarks>
    Public Property AdditionalDisplayData(ByVal hs As HomeSeerAPI.IHSApplication) As String()
        Get
            If Local() Then
                'running in homeseer
                Return mvarAddDisplayData
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarAddDisplayData
                Else
                    Try
                        Return GetDev(mvarref, hs).AdditionalDisplayData(Nothing)
                    Catch ex As Exception
                        Return mvarAddDisplayData
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String())
            If Local() Then
                'running in homeseer
                mvarAddDisplayData = value
                ChangedSetting("AdditionalDisplayData")
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_StrArray(mvarref, HomeSeerAPI.Enums.eDeviceProperty.AdditionalDisplayData, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reserved for interfacing with the devices. Usually should be as minimal as possible.
    ''' HomeSeer treats this as read only. The interface has set the value and expects the value to be passed to it on communcation.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HSmvarAddress() As String
        Get
            If mvarAddress Is Nothing Then mvarAddress = ""
            Return mvarAddress
        End Get

    End Property


    Public Property HSAddress() As String
        Get
            If mvarAddress Is Nothing Then mvarAddress = ""
            If mvarCode Is Nothing Then mvarCode = ""

            ' Combines address and code. "A1" with code "5" gives "A1-5". A blank or
            ' whitespace-only code gives "A1". A blank address with code "5" gives "5". The
            ' untrimmed text is returned.
            If String.IsNullOrEmpty(mvarCode.Trim()) Then
                Return mvarAddress
            ElseIf String.IsNullOrEmpty(mvarAddress.Trim()) Then
                Return mvarCode
            Else
                Return mvarAddress & "-" & mvarCode
            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Only mvarAddress is stored. Reading back can therefore return more than what was
            ' set, because a non-blank Code is appended.
            If mvarAddress <> value Then
                mvarAddress = value
                ChangedSetting("Address")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the address code. Primarily used with Insteon value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSCode() As String
        Get
            If mvarCode Is Nothing Then mvarCode = ""
            Return mvarCode
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            If mvarCode <> value Then
                mvarCode = value
                ChangedSetting("Code")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the address of the device. This is the "device identifier" often used by interfaces to communicate with
    ''' the device. The Address property depends on the type of device the interface is communicating with.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Address(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSAddress
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarCode Is Nothing Then mvarCode = ""
                    If mvarAddress Is Nothing Then mvarAddress = ""

                    ' Same combination rule as HSAddress, applied on the fallback path.
                    If String.IsNullOrEmpty(mvarCode.Trim()) Then
                        Return mvarAddress
                    ElseIf String.IsNullOrEmpty(mvarAddress.Trim()) Then
                        Return mvarCode
                    Else
                        Return mvarAddress & "-" & mvarCode
                    End If
                Else
                    Try
                        Return GetDev(mvarref, hs).Address(Nothing)
                    Catch ex As Exception

                        If mvarCode Is Nothing Then mvarCode = ""
                        If mvarAddress Is Nothing Then mvarAddress = ""

                        If String.IsNullOrEmpty(mvarCode.Trim()) Then
                            Return mvarAddress
                        ElseIf String.IsNullOrEmpty(mvarAddress.Trim()) Then
                            Return mvarCode
                        Else
                            Return mvarAddress & "-" & mvarCode
                        End If

                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarAddress <> value Then
                    mvarAddress = value
                    ChangedSetting("Address")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Address, value)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Retrieves the address code of the device. Primarily used with Insteon protocol
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Code(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSCode
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarCode Is Nothing Then mvarCode = ""
                    Return mvarCode
                Else
                    Try
                        Return GetDev(mvarref, hs).Code(Nothing)
                    Catch ex As Exception
                        If mvarCode Is Nothing Then mvarCode = ""
                        Return mvarCode
                    End Try
                End If


            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarCode <> value Then
                    mvarCode = value
                    ChangedSetting("Code")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Code, value)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Device relationship (such as device, feature, etc)
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Relationship(ByVal hs As HomeSeerAPI.IHSApplication) As HomeSeerAPI.Enums.eRelationship
        Get
            ' The local path reads through HSRelationship, so it can trigger the repair. The other
            ' fallbacks return the raw field.
            If Local() Then
                'running in homeseer
                Return HSRelationship
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarRelationship
                Else
                    Try
                        Return GetDev(mvarref, hs).Relationship(Nothing)
                    Catch ex As Exception
                        Return mvarRelationship
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As HomeSeerAPI.Enums.eRelationship)
            If Local() Then
                'running in homeseer
                If mvarRelationship <> value Then
                    mvarRelationship = value
                    ChangedSetting("Relationship")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Relationship, CInt(value))
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the relationship of the device.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSRelationship() As HomeSeerAPI.Enums.eRelationship
        Get
            ' Every read may run FixRootRelationship while the fix is enabled. That can change
            ' this device and others and can scan the whole device list. Use HSRelationshipRaw
            ' where a read must not trigger it.
            If gParentChildFixEnable Then
                FixRootRelationship()
            End If

            Return mvarRelationship
        End Get
        Set(ByVal value As HomeSeerAPI.Enums.eRelationship)
            mvarRelationship = value
        End Set
    End Property

    ''' <summary>
    ''' Use with CAUTION. This returns the raw, unprocessed, relationship value and does not perform any type of 
    ''' fix up on the value retrieved!
    ''' </summary>
    Public Property HSRelationshipRaw() As HomeSeerAPI.Enums.eRelationship
        Get
            ' Returns the stored value with no repair. FixRootRelationship uses this on other
            ' devices so their repair does not run from inside this one.
            Return mvarRelationship
        End Get
        Set(ByVal value As HomeSeerAPI.Enums.eRelationship)
            mvarRelationship = value
        End Set
    End Property

    ''' <summary>
    ''' An array of integers identifying associated devices.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HSAssociatedDevices() As Integer()
        Get
            ' Creating the list here means a Nothing list becomes empty after any read.
            ' FixRootRelationship treats those two cases differently for Parent_Root devices.
            If mvarAssDevs Is Nothing Then mvarAssDevs = New List(Of Integer)

            ' ToArray returns a copy, so changes to the returned array never reach the list.
            Return mvarAssDevs.ToArray
        End Get
    End Property

    ''' <summary>
    ''' An array of integers identifying associated devices.
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AssociatedDevices(ByVal hs As HomeSeerAPI.IHSApplication) As Integer()
        Get
            If mvarAssDevs Is Nothing Then mvarAssDevs = New List(Of Integer)

            If Local() Then
                'running in homeseer
                Return mvarAssDevs.ToArray
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarAssDevs.ToArray
                Else
                    Try
                        Return GetDev(mvarref, hs).AssociatedDevices(Nothing)
                    Catch ex As Exception
                        Return mvarAssDevs.ToArray
                    End Try
                End If

            End If
        End Get
    End Property
    ''' <summary>
    ''' Adds an associated device (by device reference). If the device reference already appears in the list, 
    ''' then the call to add is ignored.
    ''' </summary>
    ''' <param name="dvRef">Device reference</param>
    ''' <remarks></remarks>
    Public Sub HSAssociatedDevice_Add(ByVal dvRef As Integer)
        ' Refs below 1 are ignored and duplicates are not added, so each ref appears at most once
        ' and in the order it was first added. HSGetParent relies on index 0.
        If mvarAssDevs Is Nothing Then mvarAssDevs = New List(Of Integer)

        If dvRef < 1 Then Exit Sub

        ' With an empty list there is nothing to compare, so the ref is added directly.
        If mvarAssDevs.Count < 1 Then
            mvarAssDevs.Add(dvRef)
            Exit Sub
        End If

        Dim exists As Boolean = False
        For Each i As Integer In mvarAssDevs
            If i = dvRef Then
                exists = True
                Exit For
            End If
        Next


        If exists = False Then mvarAssDevs.Add(dvRef)

    End Sub

    ''' <summary>
    ''' Adds an associated device (by device reference). If the device reference already appears in the list, 
    ''' then the call to add is ignored.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <param name="dvRef">Device reference</param>
    ''' <remarks></remarks>
    Public Sub AssociatedDevice_Add(ByVal hs As HomeSeerAPI.IHSApplication, ByVal dvRef As Integer)
        If Local() Then
            'running in homeseer
            HSAssociatedDevice_Add(dvRef)
            Exit Sub
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
            Else
                hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_Add, dvRef)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of associated devices
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HSAssociatedDevices_Count() As Integer
        Get
            ' A Nothing list counts as 0 and is not created here.
            If mvarAssDevs Is Nothing Then Return 0

            Return mvarAssDevs.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the number of associated devices
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AssociatedDevices_Count(ByVal hs As HomeSeerAPI.IHSApplication) As Integer
        Get
            If Local() Then
                'running in homeseer
                Return HSAssociatedDevices_Count
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarAssDevs Is Nothing Then Return 0
                    Return mvarAssDevs.Count
                Else
                    Try
                        Return GetDev(mvarref, hs).AssociatedDevices_Count(Nothing)
                    Catch ex As Exception
                        ' -1 means the host lookup failed. The other live getters fall back to the
                        ' local value instead.
                        Return -1
                    End Try
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Clears the associated device list
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub HSAssociatedDevice_ClearAll()
        mvarAssDevs = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Clears the associated device list
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AssociatedDevice_ClearAll(ByVal hs As HomeSeerAPI.IHSApplication)
        If Local() Then
            'running in homeseer
            HSAssociatedDevice_ClearAll()
            Exit Sub
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
            Else
                ' 0 is sent. The property code selects the clear action.
                hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_ClearAll, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a CSV list of all the associated device (by device reference)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HSAssociatedDevices_List() As String
        Get
            ' A Nothing or empty list gives an empty string.
            If mvarAssDevs Is Nothing Then Return ""
            If mvarAssDevs.Count < 1 Then Return ""

            Dim csv As String = ""
            For Each i As Integer In mvarAssDevs
                If String.IsNullOrEmpty(csv.Trim) Then
                    csv = i.ToString
                Else
                    ' Example: entries 5, 12, 40 give "5,12,40". An empty or Nothing list gives
                    ' "".
                    csv = csv & "," & i.ToString
                End If
            Next
            Return csv

        End Get
    End Property
    ''' <summary>
    ''' Returns a CSV list of all the associated device (by device reference)
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AssociatedDevices_List(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSAssociatedDevices_List
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return HSAssociatedDevices_List
                Else
                    Try
                        Return GetDev(mvarref, hs).AssociatedDevices_List(Nothing)
                    Catch ex As Exception
                        Return HSAssociatedDevices_List
                    End Try
                End If

            End If
        End Get
    End Property
    ''' <summary>
    ''' Removes an associated device from the list. 
    ''' </summary>
    ''' <param name="dvRef"></param>
    ''' <remarks></remarks>
    Public Sub HSAssociatedDevice_Remove(ByVal dvRef As Integer)
        If mvarAssDevs Is Nothing Then mvarAssDevs = New List(Of Integer)

        ' Refs below 1 and an empty list are ignored.
        If dvRef < 1 Then Exit Sub
        If mvarAssDevs.Count < 1 Then Exit Sub


        Try
            ' List.Remove deletes the first matching entry and is a no-op when the ref is absent.
            ' Because Add rejects duplicates, the first match is the only one.
            mvarAssDevs.Remove(dvRef)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Removes an associated device from the list. 
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <param name="dvRef"></param>
    ''' <remarks></remarks>
    Public Sub AssociatedDevice_Remove(ByVal hs As HomeSeerAPI.IHSApplication, ByVal dvRef As Integer)
        If Local() Then
            'running in homeseer
            HSAssociatedDevice_Remove(dvRef)
            Exit Sub
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
            Else
                hs.DeviceProperty_Int(mvarref, HomeSeerAPI.Enums.eDeviceProperty.AssociatedDevices_Remove, dvRef)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags whether or not the device value can be changed using the dim command. (Maybe taken out).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSCan_Dim() As Boolean
        Get
            Return mvarcan_dim
        End Get
        Set(ByVal Value As Boolean)
            ' Records only when the flag differs.
            If mvarcan_dim <> Value Then
                mvarcan_dim = Value
                ChangedSetting("Can_Dim")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the device can be dimmed (Maybe taken out).
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Can_Dim(ByVal hs As HomeSeerAPI.IHSApplication) As Boolean
        Get
            If Local() Then
                'running in homeseer
                Return mvarcan_dim
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarcan_dim
                Else
                    Try
                        Return GetDev(mvarref, hs).Can_Dim(Nothing)
                    Catch ex As Exception
                        Return mvarcan_dim
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As Boolean)
            If Local() Then 'running in homeseer
                If mvarcan_dim <> value Then
                    mvarcan_dim = value
                    ChangedSetting("Can_Dim")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_Boolean(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Can_Dim, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the device type description used for the device. The interface type usually sets this type. HomeSeer displays the value with the device.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSDevice_Type_String() As String
        Get
            If String.IsNullOrEmpty(mvardev_type_string) Then
                Return ""
            Else
                Return mvardev_type_string
            End If

        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Records a change on every assignment, even when the text is the same.
            ' Device_Type_String(hs) records only when it differs.
            mvardev_type_string = value
            Me.ChangedSetting("Dev_Type_String")
        End Set
    End Property
    ''' <summary>
    ''' Sets or gets the device type description used for the device. The interface type usually sets this type. HomeSeer displays the value with the device.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Device_Type_String(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvardev_type_string
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvardev_type_string
                Else
                    Try
                        Return GetDev(mvarref, hs).Device_Type_String(Nothing)
                    Catch ex As Exception
                        Return mvardev_type_string
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvardev_type_string <> value Then
                    mvardev_type_string = value
                    ChangedSetting("Dev_Type_String")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Dev_Type_String, value)
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the device type information class. The device type information class provides the device API type and detailed sub categories. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSDeviceType() As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
        Get
            ' A missing value is created with Device_API set to No_API, so this getter never
            ' returns Nothing.
            If mvarDeviceType Is Nothing Then
                mvarDeviceType = New HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
                mvarDeviceType.Device_API = HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo.eDeviceAPI.No_API
            End If

            Return mvarDeviceType
        End Get
        Set(ByVal value As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo)
            If value Is Nothing Then
                mvarDeviceType = New HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
                mvarDeviceType.Device_API = HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo.eDeviceAPI.No_API
                ChangedSetting("DeviceType")
            Else
                mvarDeviceType = value
                ChangedSetting("DeviceType")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets the device type information class. The device type information class provides the device API type and detailed sub categories. 
    ''' 
    ''' This function provides a means to retrieve the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DeviceType_Get(ByVal hs As HomeSeerAPI.IHSApplication) As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
        Get
            ' Created here without setting Device_API, so it keeps the DeviceTypeInfo default.
            ' HSDeviceType sets No_API instead.
            If mvarDeviceType Is Nothing Then
                mvarDeviceType = New HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
            End If

            If Local() Then
                'running in homeseer
                Return mvarDeviceType
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarDeviceType
                Else
                    Try
                        Return GetDev(mvarref, hs).DeviceType_Get(Nothing)
                    Catch ex As Exception
                        Return mvarDeviceType
                    End Try
                End If

            End If
        End Get
    End Property
    ''' <summary>
    ''' Sets the device type information class.
    ''' 
    ''' This function provides a means to set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property DeviceType_Set(ByVal hs As HomeSeerAPI.IHSApplication) As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
        Set(ByVal value As HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo)
            ' Nothing is replaced by a new DeviceTypeInfo before either path, so the host never
            ' receives Nothing.
            If value Is Nothing Then
                value = New HomeSeerAPI.DeviceTypeInfo_m.DeviceTypeInfo
            End If

            If Local() Then
                'running in homeseer
                mvarDeviceType = value
                ChangedSetting("DeviceType")
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_DevType(mvarref, HomeSeerAPI.Enums.eDeviceProperty.DeviceType, value)
                End If

            End If


        End Set
    End Property
    ''' <summary>
    ''' Sets or sets the device value as a string (ie: on, off, etc).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSdevString() As String
        Get
            Return mvarDevString
        End Get
        Set(ByVal value As String)
            ' Null or empty input is stored as "".
            If StringIsNullOrEmpty(value) Then value = ""
            mvarDevString = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the device string.
    ''' 
    ''' This function provides a means to retrieve the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property devString(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarDevString
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarDevString
                Else
                    Try
                        Return GetDev(mvarref, hs).devString(Nothing)
                    Catch ex As Exception
                        Return mvarDevString
                    End Try
                End If


            End If
        End Get

    End Property

    ''' <summary>
    ''' Specifies the changed device string value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NewDevString() As String
        Get
            Return mvarNewDevString
        End Get
        Set(ByVal value As String)
            ' Null or empty input is stored as "".
            If StringIsNullOrEmpty(value) Then value = ""
            mvarNewDevString = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the devices actual value such as on, or 50 (%) for example.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSdevValue() As Double
        Get
            Return mvarDevValue
        End Get
        Set(ByVal Value As Double)
            mvarDevValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets the devices actual value such as on, or 50 (%) for example.
    ''' 
    ''' This function provides a means to retrieve the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property devValue(ByVal hs As HomeSeerAPI.IHSApplication) As Double
        Get
            If Local() Then
                'running in homeseer
                Return mvarDevValue
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarDevValue
                Else
                    Try
                        Return GetDev(mvarref, hs).devValue(Nothing)
                    Catch ex As Exception
                        Return mvarDevValue
                    End Try
                End If

            End If
        End Get
    End Property

    ''' <summary>
    ''' Specifies the changed device value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NewDevValue() As Double
        Get
            Return mvarNewDevValue
        End Get
        Set(ByVal Value As Double)
            mvarNewDevValue = Value
        End Set
    End Property

    ''' <summary>
    ''' When devvalue AND devstring has been changed then use this property to determine which one to use to change the device. When true then use value if false then string.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ChangedValueORString() As Boolean
        Get
            Return mvarNewStringOrValue
        End Get
        Set(ByVal Value As Boolean)
            mvarNewStringOrValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Will hold the image for the device image file relative to interfaces folder.
    '''
    ''' If blank, it usually displays a blank image on the devices screen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSImage() As String
        Get
            If String.IsNullOrEmpty(mvarImage) Then
                Return ""
            Else
                Return mvarImage
            End If

        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            ' The first check covers a Nothing field, so the comparison never sees Nothing.
            If (mvarImage Is Nothing OrElse mvarImage <> value) Then
                mvarImage = value
                ChangedSetting("Image")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Will hold the image for the device image file relative to interfaces folder.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' 
    ''' If blank, it usually displays a blank image on the devices screen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Image(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarImage
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarImage
                Else
                    Try
                        Return GetDev(mvarref, hs).Image(Nothing)
                    Catch ex As Exception
                        Return mvarImage
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarImage <> value Then
                    mvarImage = value
                    ChangedSetting("Image")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Image, value)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Will hold the image for the large device image file relative to interfaces folder.
    '''
    ''' If blank, it usually displays a blank image on the devices screen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSImageLarge() As String
        Get
            If String.IsNullOrEmpty(mvarImageLarge) Then
                Return ""
            Else
                Return mvarImageLarge
            End If
        End Get
        Set(ByVal value As String)

            If value Is Nothing Then value = ""

            If (mvarImageLarge Is Nothing OrElse mvarImageLarge <> value) Then


                mvarImageLarge = value

                ' CheckSmallDeviceImage runs only after startup and before the change is recorded.
                ' The local path of ImageLarge(hs) writes the field directly and does not call it.
                If gStartingUp = False Then CheckSmallDeviceImage(Me)

                ChangedSetting("ImageLarge")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Will hold the image for the large device image file relative to interfaces folder.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' 
    ''' If blank, it usually displays a blank image on the devices screen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ImageLarge(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarImageLarge
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarImageLarge
                Else
                    Try
                        Return GetDev(mvarref, hs).ImageLarge(Nothing)
                    Catch ex As Exception
                        Return mvarImageLarge
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarImageLarge <> value Then
                    mvarImageLarge = value

                    ChangedSetting("ImageLarge")

                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.ImageLarge, value)
                End If
            End If
        End Set
    End Property

    Public Property HSInterface() As String
        Get
            If mvarinterface Is Nothing Then mvarinterface = ""
            Return mvarinterface
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' The first check covers a Nothing field, so the comparison never sees Nothing.
            If mvarinterface Is Nothing OrElse mvarinterface <> value Then
                mvarinterface = value
                ChangedSetting("Interface")

            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies the name of the interface which owns the device. Good for single instance interfaces.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [Interface](ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarinterface
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarinterface
                Else
                    Try
                        Return GetDev(mvarref, hs).[Interface](Nothing)
                    Catch ex As Exception
                        Return mvarinterface
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            ' Goes through HSInterface, which records a change only when the value differs.
            If Local() Then
                'running in homeseer
                Me.HSInterface = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.[Interface], value)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies the name of the interface instance that owns the device. If more than one instance can be used then this helps to determine which device belongs to which instance.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSInterfaceInstance() As String
        Get
            Return mvarInterfaceInstance
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Records only when the value differs. The local path of InterfaceInstance(hs) records
            ' even when it is the same.
            If mvarInterfaceInstance <> value Then
                mvarInterfaceInstance = value
                ChangedSetting("InterfaceInstance")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies the name of the interface instance that owns the device. If more than one instance can be used then this helps to determine which device belongs to which instance.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InterfaceInstance(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get

            If Local() Then
                'running in homeseer
                Return mvarInterfaceInstance
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarInterfaceInstance
                Else
                    Try
                        Return GetDev(mvarref, hs).InterfaceInstance(Nothing)
                    Catch ex As Exception
                        Return mvarInterfaceInstance
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                mvarInterfaceInstance = value
                ChangedSetting("InterfaceInstance")
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.InterfaceInstance, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' This provides time in TimeSpan format of how long ago the device has detected a change
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSTimeSinceChange() As TimeSpan
        Get
            Return mvarTimeSinceChange
        End Get
        Set(ByVal value As TimeSpan)
            mvarTimeSinceChange = value
        End Set
    End Property
    ''' <summary>
    ''' Specifies when the device last changed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSLast_Change() As Date
        Get
            Return mvarLastChange
        End Get
        Set(ByVal value As Date)
            mvarLastChange = value
        End Set
    End Property
    ''' <summary>
    ''' Specifies when the device last changed.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Last_Change(ByVal hs As HomeSeerAPI.IHSApplication) As Date
        Get
            If Local() Then
                'running in homeseer
                Return mvarLastChange
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarLastChange
                Else
                    Try
                        Return GetDev(mvarref, hs).Last_Change(Nothing)
                    Catch ex As Exception
                        Return mvarLastChange
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As Date)
            If Local() Then
                'running in homeseer
                mvarLastChange = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_Date(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Last_Change, value)
                End If
            End If
        End Set
    End Property


    Public Property HSName() As String
        Get
            If mvarname Is Nothing Then mvarname = ""
            Return mvarname
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Records only when the name differs, so repeated assignments do not add changes.
            If mvarname <> value Then
                mvarname = value
                ChangedSetting("Name")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies the name of the device.
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarname
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarname
                Else
                    Try
                        Return GetDev(mvarref, hs).Name(Nothing)
                    Catch ex As Exception
                        Return mvarname
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                Me.HSName = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Name, value)
                End If
            End If
        End Set
    End Property

    Public Property HSLocation() As String
        Get
            If mvarlocation Is Nothing Then mvarlocation = ""
            Return mvarlocation
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Leading and trailing spaces are removed before comparing, so "  Kitchen " is stored
            ' as "Kitchen" and equal text records nothing.
            Dim trimmed As String = value.Trim
            If mvarlocation <> trimmed Then
                mvarlocation = trimmed
                ChangedSetting("Location")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies the location of the device. A location is normally called the associated room in the web app or other interfaces.
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Location(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarlocation
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarlocation
                Else
                    Try
                        Return GetDev(mvarref, hs).Location(Nothing)
                    Catch ex As Exception
                        Return mvarlocation
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Trimmed before both paths, so the host receives the same text that would be stored
            ' locally.
            value = value.Trim

            If Local() Then
                'running in homeseer
                Me.HSLocation = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Location, value)
                End If
            End If
        End Set
    End Property
    Public Property HSLocation2() As String
        Get
            If mvarlocation2 Is Nothing Then mvarlocation2 = ""
            Return mvarlocation2
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            Dim trimmed As String = value.Trim
            If mvarlocation2 <> trimmed Then
                mvarlocation2 = trimmed
                ChangedSetting("Location2")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies the second location of the device. A location is normally called the associated room in the web app or other interfaces.
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Location2(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarlocation2
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarlocation2
                Else
                    Try
                        Return GetDev(mvarref, hs).Location2(Nothing)
                    Catch ex As Exception
                        Return mvarlocation2
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            value = value.Trim

            If Local() Then
                'running in homeseer
                Me.HSLocation2 = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Location2, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies a class that can be used to save any kind of data. Serialization is used to save the data. The data CANNOT include any references, such as text, dates, etc... it can only save data such as integers, booleans, floats, doubles...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSPlugExtraData() As HomeSeerAPI.PlugExtraData.clsPlugExtraData
        Get

            ' Created on first read, so this getter never returns Nothing.
            If mvarPlugExtraData Is Nothing Then mvarPlugExtraData = New HomeSeerAPI.PlugExtraData.clsPlugExtraData

            Return mvarPlugExtraData

        End Get
        Set(ByVal Value As HomeSeerAPI.PlugExtraData.clsPlugExtraData)
            mvarPlugExtraData = Value

        End Set
    End Property
    ''' <summary>
    ''' Gets a class that can be used to save any kind of data. Serialization is used to save the data. The data CANNOT include any references, such as text, dates, etc... it can only save data such as integers, booleans, floats, doubles...
    ''' 
    ''' This function provides a means to retrieve the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PlugExtraData_Get(ByVal hs As HomeSeerAPI.IHSApplication) As HomeSeerAPI.PlugExtraData.clsPlugExtraData
        Get
            ' May return Nothing. Unlike HSPlugExtraData, this getter does not create the object.
            If Local() Then
                'running in homeseer
                Return mvarPlugExtraData
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarPlugExtraData
                Else
                    Try
                        Return GetDev(mvarref, hs).PlugExtraData_Get(Nothing)
                    Catch ex As Exception
                        Return mvarPlugExtraData
                    End Try
                End If

            End If
        End Get
    End Property
    ''' <summary>
    ''' Sets a class that can be used to save any kind of data.
    ''' 
    ''' This function provides a means to set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property PlugExtraData_Set(ByVal hs As HomeSeerAPI.IHSApplication) As HomeSeerAPI.PlugExtraData.clsPlugExtraData
        Set(ByVal value As HomeSeerAPI.PlugExtraData.clsPlugExtraData)
            If Local() Then
                'running in homeseer
                mvarPlugExtraData = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_PlugData(mvarref, HomeSeerAPI.Enums.eDeviceProperty.PlugExtraData, value)
                End If
            End If
        End Set
    End Property

    Public Property HSScaleText() As String
        Get
            If mvarScaleText Is Nothing Then
                mvarScaleText = ""
                Return mvarScaleText
            Else
                Return mvarScaleText
            End If

        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If mvarScaleText <> value Then
                mvarScaleText = value
                ChangedSetting("ScaleText")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies the displayed range text name
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ScaleText(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarScaleText

            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarScaleText

                Else
                    Try
                        Return GetDev(mvarref, hs).ScaleText(Nothing)
                    Catch ex As Exception
                        Return mvarScaleText
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Unlike HSScaleText, the local path stores without recording a change.
            If Local() Then
                'running in homeseer
                mvarScaleText = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.ScaleText, value)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Specifies the script name that is executing the function when the device's status changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSScriptName() As String
        Get
            If mvarScriptName Is Nothing Then mvarScriptName = ""
            Return mvarScriptName
        End Get
        Set(ByVal value As String)
            ' Records a change on every assignment, even when the name is the same.
            If value Is Nothing Then value = ""
            mvarScriptName = value
            ChangedSetting("ScriptName")
        End Set
    End Property

    ''' <summary>
    ''' Specifies the script name that is executing the function when the device's status changes
    '''  
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ScriptName(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSScriptName
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarScriptName Is Nothing Then mvarScriptName = ""
                    Return mvarScriptName
                Else
                    Try
                        Return GetDev(mvarref, hs).ScriptName(Nothing)
                    Catch ex As Exception
                        If mvarScriptName Is Nothing Then mvarScriptName = ""
                        Return mvarScriptName
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarScriptName <> value Then
                    mvarScriptName = value
                    ChangedSetting("ScriptName")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.ScriptName, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the function that is executing when the device's status changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HSScriptFunc() As String
        Get
            If mvarScriptFunc Is Nothing Then mvarScriptFunc = ""
            Return mvarScriptFunc
        End Get
        Set(ByVal value As String)
            ' Records a change on every assignment, even when the name is the same.
            If value Is Nothing Then value = ""
            mvarScriptFunc = value
            ChangedSetting("ScriptFunc")
        End Set
    End Property
    ''' <summary>
    ''' Specifies the function that is executing when the device's status changes
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ScriptFunc(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return HSScriptFunc
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    If mvarScriptFunc Is Nothing Then mvarScriptFunc = ""
                    Return mvarScriptFunc
                Else
                    Try
                        Return GetDev(mvarref, hs).ScriptFunc(Nothing)
                    Catch ex As Exception
                        If mvarScriptFunc Is Nothing Then mvarScriptFunc = ""
                        Return mvarScriptFunc
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            If Local() Then
                'running in homeseer
                If mvarScriptFunc <> value Then
                    mvarScriptFunc = value
                    ChangedSetting("ScriptFunc")
                End If
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.ScriptFunc, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sort code property. This property is NOT serialized
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortCode() As String
        Get
            Return mvarSortCode
        End Get
        Set(ByVal Value As String)
            mvarSortCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Sort String property. This property is NOT serialized
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortString() As String
        Get
            Return mvarSortString
        End Get
        Set(ByVal Value As String)
            mvarSortString = Value
        End Set
    End Property

    ''' <summary>
    ''' Sort Time property. This property is NOT serialized
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortTime() As String
        Get
            Return mvarSortTime
        End Get
        Set(ByVal Value As String)
            mvarSortTime = Value
        End Set
    End Property


    Public Property HSStatus_Support() As Boolean
        Get
            Return mvarstatus_support
        End Get
        Set(ByVal Value As Boolean)
            ' Records a change on every assignment, even when the value is unchanged.
            mvarstatus_support = Value
            ChangedSetting("Status_Support")
        End Set
    End Property
    ''' <summary>
    ''' Specifies whether or not the device provides status feedback. If yes then devices screen will provide the on and off buttons when the common status of the device is on and off. If not then only on is displayed.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Status_Support(ByVal hs As HomeSeerAPI.IHSApplication) As Boolean
        Get
            If Local() Then
                'running in homeseer
                Return mvarstatus_support
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarstatus_support
                Else
                    Try
                        Return GetDev(mvarref, hs).Status_Support(Nothing)
                    Catch ex As Exception
                        Return mvarstatus_support
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As Boolean)
            ' The local path records a change even when the value is unchanged.
            If Local() Then
                'running in homeseer
                mvarstatus_support = value
                ChangedSetting("Status_Support")
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_Boolean(mvarref, HomeSeerAPI.Enums.eDeviceProperty.Status_Support, value)
                End If
            End If
        End Set
    End Property

    Public Property HSStringSelected() As Object
        Get
            Return mvarStringSelected
        End Get
        Set(ByVal Value As Object)
            mvarStringSelected = Value
        End Set
    End Property
    ''' <summary>
    ''' Specifies the value of the selected string if using a dropdown list
    ''' 
    ''' This function provides a means to set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StringSelected(ByVal hs As HomeSeerAPI.IHSApplication) As Object
        Get
            ' Always returns the local field, even when hs is given.
            Return mvarStringSelected
        End Get
        Set(ByVal value As Object)
            If Local() Then
                'running in homeseer
                mvarStringSelected = value

                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    ' Only a String or a String() is sent to the host. Values of any other type
                    ' are dropped.
                    If TypeOf value Is String Then
                        hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.StringSelected, Convert.ToString(value))
                    ElseIf TypeOf value Is String() Then
                        hs.DeviceProperty_StrArray(mvarref, HomeSeerAPI.Enums.eDeviceProperty.StringSelected, CType(value, String()))
                    End If
                End If
            End If
        End Set
    End Property

    Public Property HSUserNote() As String
        Get
            Return mvarUserNote
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "" before comparing, so clearing the note records only when it held
            ' text.
            If Value Is Nothing Then Value = ""
            If mvarUserNote <> Value Then
                mvarUserNote = Value
                ChangedSetting("UserNote")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies a completely user entered note regarding the device.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserNote(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarUserNote
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarUserNote
                Else
                    Try
                        Return GetDev(mvarref, hs).UserNote(Nothing)
                    Catch ex As Exception
                        Return mvarUserNote
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""

            ' Unlike HSUserNote, the local path stores without comparing and does not record a
            ' change.
            If Local() Then
                'running in homeseer
                mvarUserNote = value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.UserNote, value)
                End If
            End If
        End Set
    End Property


    Public Property HSUserAccess() As String
        Get
            Return mvarUserAccess
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "" here, unlike UserAccess(hs), which uses "Any".
            If Value Is Nothing Then Value = ""
            If mvarUserAccess <> Value Then
                mvarUserAccess = Value
                ChangedSetting("UserAccess")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The viewing access of the device depending on what the user logs in as. 
    ''' </summary>
    ''' <remarks>
    ''' Admin access will see all devices.
    ''' Any access - all users that are logged in
    ''' any other specific text, that is not Admin or Any - then it's user access for that user name only;
    ''' other users do not see the device.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </remarks>
    Public Property UserAccess(ByVal hs As HomeSeerAPI.IHSApplication) As String
        Get
            If Local() Then
                'running in homeseer
                Return mvarUserAccess
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                    Return mvarUserAccess
                Else
                    Try
                        Return GetDev(mvarref, hs).UserAccess(Nothing)
                    Catch ex As Exception
                        Return mvarUserAccess
                    End Try
                End If

            End If
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "Any" here, while HSUserAccess turns Nothing into "". The local path
            ' stores the value without recording a change.
            If value Is Nothing Then value = "Any"

            If Local() Then
                'running in homeseer
                mvarUserAccess = value

                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)
                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.UserAccess, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' New collection for status graphics list
    ''' </summary>
    '''
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SGPairs() As List(Of StatusGraphic)
        Get
            ' Created on first read, so callers can add without a Nothing check.
            If mvarSGPairs Is Nothing Then mvarSGPairs = New List(Of StatusGraphic)

            Return mvarSGPairs
        End Get
        Set(ByVal Value As List(Of StatusGraphic))
            ' Nothing is replaced by an empty list, so the getter never returns Nothing.
            If Value Is Nothing Then
                mvarSGPairs = New List(Of StatusGraphic)
            Else
                mvarSGPairs = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies ControlUse from the first stored graphic whose Value equals value exactly. Double
    ''' equality is used, and stored range entries are not excluded. With no match, sgitem is left
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateStatusGraphicControlUseByValue(ByVal value As Double, ByRef sgitem As StatusGraphic)

        Try

            If mvarSGPairs IsNot Nothing Then
                If mvarSGPairs.Count > 0 Then

                    For Each p As StatusGraphic In mvarSGPairs
                        If p.Value = value Then
                            sgitem.ControlUse = p.ControlUse
                            Exit For
                        End If
                    Next
                End If


            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub UpdateStatusGraphicControlUseByRange(ByVal min As Double, ByVal max As Double, ByRef sgitem As StatusGraphic)

        Try

            If mvarSGPairs IsNot Nothing Then
                If mvarSGPairs.Count > 0 Then

                    For Each p As StatusGraphic In mvarSGPairs
                        ' A stored entry matches only if it is a range and both ends equal
                        ' exactly.
                        If p.IsRange = True And p.RangeMin = min And p.RangeMax = max Then
                            sgitem.ControlUse = p.ControlUse
                            Exit For
                        End If
                    Next


                End If
            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub UpdateStatusGraphicControlUseForRangeCollection(ByRef sglist As List(Of StatusGraphic))

        Try

            If mvarSGPairs IsNot Nothing AndAlso sglist IsNot Nothing Then
                For Each sg As StatusGraphic In sglist
                    ' Every item is treated as a range here, whatever its IsRange.
                    ' UpdateStatusGraphicControlUseForList is the variant that chooses by IsRange.
                    UpdateStatusGraphicControlUseByRange(sg.RangeMin, sg.RangeMax, sg)
                Next
            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub UpdateStatusGraphicControlUseForList(ByRef sglist As List(Of StatusGraphic))

        Try
            ' Nothing is done when the stored list is empty or Nothing, or when sglist is Nothing.
            If mvarSGPairs IsNot Nothing AndAlso mvarSGPairs.Count > 0 AndAlso sglist IsNot Nothing Then
                For Each sg As StatusGraphic In sglist

                    If sg.IsRange = True Then
                        UpdateStatusGraphicControlUseByRange(sg.RangeMin, sg.RangeMax, sg)
                    Else
                        UpdateStatusGraphicControlUseByValue(sg.Value, sg)

                    End If

                Next
            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub ClearStatusGraphics()

        Try

            ' Empties the list in place, so every reference to this list sees it empty.
            If mvarSGPairs IsNot Nothing Then
                mvarSGPairs.Clear()
            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub DeleteStatusGraphicByValue(ByVal value As Double)

        Try

            If mvarSGPairs IsNot Nothing Then

                ' Removing inside For Each works only because the loop exits right after.
                ' Continuing the enumeration after Remove would throw. Only the first match is
                ' removed.
                For Each sg As StatusGraphic In mvarSGPairs
                    If sg.Value = value Then
                        mvarSGPairs.Remove(sg)
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub DeleteStatusGraphicByRange(ByVal min As Double)

        Try

            If mvarSGPairs IsNot Nothing Then

                For Each sg As StatusGraphic In mvarSGPairs
                    ' Matches on RangeMin alone. With ranges 0..10 and 0..50, only the one earlier
                    ' in the list is removed.
                    If sg.IsRange = True AndAlso sg.RangeMin = min Then
                        mvarSGPairs.Remove(sg)
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Replaces the stored graphic that matches sg, or appends sg when none matches. An empty or
    ''' Nothing list is first filled from GetStatusGraphicCollection for this device.
    ''' </summary>
    Public Sub UpdateSGPairs(ByVal sg As StatusGraphic)

        Dim found As Boolean = False

        If mvarSGPairs Is Nothing OrElse mvarSGPairs.Count = 0 Then
            mvarSGPairs = Scheduler.Util.Devices.Graphics.GetStatusGraphicCollection(Me)
        End If

        If mvarSGPairs IsNot Nothing Then

            For Each obj As StatusGraphic In mvarSGPairs
                If obj.IsRange = False Then
                    ' A stored single value matches on Value alone, whatever sg.IsRange is. A
                    ' stored range matches on both ends.
                    If obj.Value = sg.Value Then
                        mvarSGPairs.Remove(obj)
                        ' The replacement is added at the end, so replacing an entry moves it to
                        ' the last position. Exit For follows because the list was changed during
                        ' enumeration.
                        mvarSGPairs.Add(sg)
                        found = True
                        Exit For
                    End If
                Else
                    If obj.RangeMin = sg.RangeMin And obj.RangeMax = sg.RangeMax Then
                        mvarSGPairs.Remove(obj)
                        mvarSGPairs.Add(sg)
                        found = True
                        Exit For
                    End If
                End If
            Next

            ' Appending when nothing matched means each value or range is kept only once by this
            ' method.
            If found = False Then mvarSGPairs.Add(sg)
        End If

    End Sub

    Public Property VGPairs() As clsVGPairs
        Get
            ' Created on first read, so callers can add without a Nothing check.
            If mvarVGPairs Is Nothing Then mvarVGPairs = New clsVGPairs
            Return mvarVGPairs
        End Get
        Set(ByVal Value As clsVGPairs)
            ' Nothing is replaced by an empty collection, so the getter never returns Nothing.
            If Value Is Nothing Then
                mvarVGPairs = New clsVGPairs
            Else
                mvarVGPairs = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' VS pairs
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VSPairs() As clsVSPairs
        Get
            ' Created on first read, so callers can add without a Nothing check.
            If mvarVSPairs Is Nothing Then mvarVSPairs = New clsVSPairs
            Return mvarVSPairs
        End Get
        Set(ByVal Value As clsVSPairs)
            ' Nothing is replaced by an empty collection, so the getter never returns Nothing.
            If Value Is Nothing Then
                mvarVSPairs = New clsVSPairs
            Else
                mvarVSPairs = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parses entries separated by Chr(1). Within each entry, field 1 before Chr(2) becomes the
    ''' status label and field 2 the value. A leading "~" makes a Status pair, "*" a Control pair,
    ''' and no mark a pair for both.
    ''' </summary>
    Public WriteOnly Property HSOLD_values() As String
        Set(ByVal Value As String)
            Try
                ' Null or empty input leaves the existing pairs untouched.
                If StringIsNullOrEmpty(Value) Then Exit Property

                Dim entries() As String = Split(Value, Chr(1))
                Dim statusText As String
                Dim valueText As String
                Dim pair As HomeSeerAPI.VSVGPairs.VSPair
                For i As Integer = 0 To UBound(entries)
                    If StringIsNullOrEmpty(entries(i)) = False Then
                        ' Each entry has its own Try, so one malformed entry is skipped without
                        ' losing the rest.
                        Try
                            statusText = MidString(entries(i), 1, Chr(2))
                            valueText = MidString(entries(i), 2, Chr(2))
                            If (statusText.Trim.StartsWith("~")) Then
                                'get matching pair
                                Me.VSPairs.GetPairByValue(Val(valueText.Trim), HomeSeerAPI.ePairStatusControl.Status)
                                pair = New HomeSeerAPI.VSVGPairs.VSPair(HomeSeerAPI.ePairStatusControl.Status)
                                statusText = statusText.TrimStart(" "c)
                                ' Removes the leading "~" or "*" after any spaces before it.
                                statusText = statusText.Substring(1)
                            ElseIf (statusText.Trim.StartsWith("*")) Then
                                'get matching pair
                                Me.VSPairs.GetPairByValue(Val(valueText.Trim), HomeSeerAPI.ePairStatusControl.Control)
                                pair = New HomeSeerAPI.VSVGPairs.VSPair(HomeSeerAPI.ePairStatusControl.Control)
                                statusText = statusText.TrimStart(" "c)
                                statusText = statusText.Substring(1)
                            Else
                                'get matching pair
                                Me.VSPairs.GetPairByValue(Val(valueText.Trim), HomeSeerAPI.ePairStatusControl.Both)
                                pair = New HomeSeerAPI.VSVGPairs.VSPair(HomeSeerAPI.ePairStatusControl.Both)
                            End If
                            ' A value containing "..." becomes a range. Example: value "1...99"
                            ' gives RangeStart 1, RangeEnd 99 and 0 status decimals. Val reads
                            ' leading digits and yields 0 for non-numeric text.
                            If (valueText.Contains("...")) Then
                                Dim rmin As Double = Val(MidString(valueText, 1, "...").Trim)
                                Dim rmax As Double = Val(MidString(valueText, 2, "...").Trim)
                                pair.PairType = HomeSeerAPI.VSVGPairs.VSVGPairType.Range
                                pair.Status = statusText.Trim
                                pair.RangeStart = rmin
                                pair.RangeEnd = rmax
                                pair.RangeStatusDecimals = 0
                            Else
                                pair.PairType = HomeSeerAPI.VSVGPairs.VSVGPairType.SingleValue
                                pair.Status = statusText.Trim
                                ' Example: value " 50 " gives 50. A value such as "abc" gives 0.
                                pair.Value = Val(valueText.Trim)
                            End If
                            ' Each parsed pair is stored through VSPairs.SetValue, whose getter
                            ' creates the collection if it is missing.
                            Me.VSPairs.SetValue(pair)

                        Catch ex As Exception

                        End Try

                    End If
                Next


            Catch ex As Exception

            End Try

        End Set
    End Property

    Public WriteOnly Property OLD_Values(hs As HomeSeerAPI.IHSApplication) As String
        Set(ByVal Value As String)

            ' Nothing is sent or parsed as "", which HSOLD_values then ignores.
            If Value Is Nothing Then Value = ""

            If Local() Then
                'running in homeseer
                Me.HSOLD_values() = Value
                Exit Property
            Else
                If hs Is Nothing Then
                    'running in homeseer (hs is null)

                Else
                    hs.DeviceProperty_String(mvarref, HomeSeerAPI.Enums.eDeviceProperty.OLD_Values, Value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Use with CAUTION. When retrieving the Misc value the returned value is the bitflag value and not just the Misc value. 
    ''' You can use dvMISC_Check function to check for specific values.
    ''' When setting the value of Misc, the value is treated as a single bitflag value, so make sure its one value that is being set 
    ''' and is one of the self::dvMISC values.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Misc() As UInt32
        Get
            Return mvarmisc
        End Get
        Set(ByVal Value As UInt32)
            ' Assigns the whole bit field, so any flag not in Value is cleared. Use dvMISC_Set or
            ' dvMISC_Clear to change a single flag.
            mvarmisc = Value
            ChangedSetting("Misc")
        End Set
    End Property
    ''' <summary>
    ''' This returns whether or not the bitflag misc value can be ANDed with this device's misc value AND
    ''' if the result of the compare is True. If True, then this function returns true, else it returns false.
    ''' </summary>
    ''' <param name="Misc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dvMISC_Check(ByVal Misc As HomeSeerAPI.Enums.dvMISC) As Boolean

        ' True when any bit is shared. A mask with several bits passes if just one of them is set.
        ' Example: misc 0x1002 checked against 0x3 gives True, even though bit 0x1 is clear.
        If CBool(mvarmisc And Misc) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' This returns whether or not the bitflag misc value can be ANDed with this device's misc value AND
    ''' if the result of the compare is True. If True, then this function returns true, else it returns false.
    '''
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <param name="Misc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MISC_Check(ByVal hs As HomeSeerAPI.IHSApplication, ByVal Misc As HomeSeerAPI.Enums.dvMISC) As Boolean
        If Local() Then
            'running in homeseer
            Return dvMISC_Check(Misc)
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
                Return dvMISC_Check(Misc)

            Else
                Try
                    Return GetDev(mvarref, hs).MISC_Check(Nothing, Misc)
                Catch ex As Exception
                    Return dvMISC_Check(Misc)
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' This first checks to see if the bitflag value can be ANDed to the device's misc value
    ''' AND if the bitflag value is currently SET in the device's misc value. If the bitflag value
    ''' is set and ANDed with the device's misc value then the bitflag is removed.
    ''' </summary>
    ''' <param name="MISC"></param>
    ''' <remarks></remarks>
    Public Sub dvMISC_Clear(ByVal MISC As HomeSeerAPI.Enums.dvMISC)

        ' Writes and records only when the bit was set. Example: 0x1003 clearing 0x1 gives 0x1002
        ' and records "Misc"; clearing 0x4 changes nothing.
        If (mvarmisc And Not MISC) <> mvarmisc Then
            mvarmisc = mvarmisc And Not MISC
            ChangedSetting("Misc")
        End If

    End Sub

    ''' <summary>
    ''' This first checks to see if the bitflag value can be ANDed to the device's misc value
    ''' AND if the bitflag value is currently SET in the device's misc value. If the bitflag value
    ''' is set and ANDed with the device's misc value then the bitflag is removed.
    '''
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <param name="MISC"></param>
    ''' <remarks></remarks>
    Public Sub MISC_Clear(ByVal hs As HomeSeerAPI.IHSApplication, ByVal MISC As HomeSeerAPI.Enums.dvMISC)
        If Local() Then
            'running in homeseer
            dvMISC_Clear(MISC)
            Exit Sub
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
            Else
                hs.DeviceProperty_dvMISC(mvarref, HomeSeerAPI.Enums.eDeviceProperty.MISC_Clear, MISC)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This first checks to see if the bitflag value can be ORed to the device's misc value
    ''' AND if the bitflag value is currently NOT SET in the device's misc value. If the bitflag value
    ''' is not set and ANDed with the device's misc value then the bitflag is added so its set.
    ''' </summary>
    ''' <param name="MISC"></param>
    ''' <remarks></remarks>
    Public Sub dvMISC_Set(ByVal MISC As HomeSeerAPI.Enums.dvMISC)

        ' Writes and records only when a new bit is added. Example: 0x1000 setting 0x2 gives
        ' 0x1002; setting 0x1000 again records nothing.
        If (mvarmisc Or MISC) <> mvarmisc Then
            mvarmisc = mvarmisc Or MISC
            ChangedSetting("Misc")
        End If

    End Sub
    ''' <summary>
    ''' This first checks to see if the bitflag value can be ORed to the device's misc value
    ''' AND if the bitflag value is currently NOT SET in the device's misc value. If the bitflag value
    ''' is not set and ANDed with the device's misc value then the bitflag is added so its set.
    ''' 
    ''' This function provides a means to retrieve/set the device's property LIVE from HomeSeer.
    ''' </summary>
    ''' <param name="MISC"></param>
    ''' <remarks></remarks>
    Public Sub MISC_Set(ByVal hs As HomeSeerAPI.IHSApplication, ByVal MISC As HomeSeerAPI.Enums.dvMISC)
        If Local() Then
            'running in homeseer
            dvMISC_Set(MISC)
            Exit Sub
        Else
            If hs Is Nothing Then
                'running in homeseer (hs is null)
            Else
                hs.DeviceProperty_dvMISC(mvarref, HomeSeerAPI.Enums.eDeviceProperty.MISC_Set, MISC)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the parent device if one exists. Only returns a device if there is only ONE 
    ''' device associated. A device cannot have one parent ONLY so the only time a device can
    ''' have one associated device only if its a feature.
    ''' 
    ''' If this function returns null then this device is not a feature of another device.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HSGetParent() As DeviceClass
        Dim parent As DeviceClass = Nothing

        ' A parent is returned only when there is exactly one associated device. No entries or
        ' several entries give Nothing.
        If mvarAssDevs Is Nothing Then Return Nothing
        If mvarAssDevs.Count < 1 Then Return Nothing
        If mvarAssDevs.Count > 1 Then Return Nothing

        Try

            ' Looks the parent up by "K" plus its ref, e.g. ref 42 uses key "K42". Any failure,
            ' including a failed cast, returns Nothing.
            parent = CType(DeviceListSync("K" & mvarAssDevs(0).ToString), DeviceClass)

        Catch ex As Exception
            parent = Nothing
        End Try

        Return parent

    End Function

    ''' <summary>
    ''' This registers a particular device setting/property that was changed. After the device is loaded this should NOT be done unless its a save call.
    ''' 
    ''' Call with the name of the property name (ie: name, value, etc)
    ''' </summary>
    ''' <param name="What"></param>
    ''' <remarks></remarks>
    Public Sub ChangedSetting(ByVal What As String)

        'if you do not want to track any changes then you can turn this property off.
        If SettingChanged_Ignore = True Then Exit Sub
        ' Names that are empty or only whitespace are dropped.
        If String.IsNullOrEmpty(What) Then Exit Sub
        If String.IsNullOrEmpty(What.Trim) Then Exit Sub

        SyncLock SettingsChanged_LockObject
            ' A HashSet keeps each name once, so repeated changes to one property produce a single
            ' entry.
            SettingChanged_What.Add(What)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Returns the recorded names joined by commas and empties the set. Example:
    ''' {"Name","Location"} gives "Name,Location". HashSet order is not guaranteed, so callers must
    ''' not rely on the order of the names.
    ''' </summary>
    Public Function ChangedSetting_Process() As String
        Dim names As String = ""

        ' With nothing recorded, the time is still stamped and "" is returned.
        If SettingChanged_What.Count = 0 Then
            SettingChanged_Time = Now
            Return ""
        End If

        Try

            SyncLock SettingsChanged_LockObject

                For Each sWhat As String In SettingChanged_What
                    Try

                        If sWhat Is Nothing Then Continue For
                        If String.IsNullOrEmpty(sWhat) Then Continue For
                        If String.IsNullOrEmpty(sWhat.Trim) Then Continue For

                        If names.Length < 1 Then
                            names = sWhat
                        Else
                            names = names & "," & sWhat
                        End If

                    Catch ex As Exception

                    End Try

                Next

                ' Clearing inside the same lock as the read means a name added by ChangedSetting
                ' is either in this result or kept for the next call.
                SettingChanged_What.Clear()

            End SyncLock

        Catch ex As Exception

        End Try

        ' The time is stamped only when at least one name was returned. A set holding only blank
        ' names returns "" without a new time.
        If names IsNot Nothing AndAlso names.Length > 0 Then SettingChanged_Time = Now
        Return names
    End Function

    Public Function ChangedSetting_Count() As Integer
        ' Counts recorded names, including any that ChangedSetting_Process would skip as blank.
        Return SettingChanged_What.Count
    End Function

    Public Property ButtonScripts() As Hashtable
        Get
            ' Creates the table if missing, so callers can always add to it.
            If mvarButtonScripts Is Nothing Then mvarButtonScripts = New Hashtable
            Return mvarButtonScripts
        End Get
        Set(ByVal Value As Hashtable)
            ' Nothing is replaced by an empty table, so the getter never returns Nothing.
            If Value Is Nothing Then Value = New Hashtable
            mvarButtonScripts = Value
        End Set
    End Property

    Public ReadOnly Property ButtonScriptsCount() As Integer
        Get
            ' Creates the table if missing, so a count can always be read.
            If mvarButtonScripts Is Nothing Then mvarButtonScripts = New Hashtable
            Return mvarButtonScripts.Count
        End Get
    End Property

    ''' <summary>
    ''' This property specifies the type of display a device can have at any given time.
    ''' </summary>
    Public Property DisplayType As Model.Devices.PriorityDisplayType
        Get
            Return Me.mvarDisplayType
        End Get
        Set(ByVal value As Model.Devices.PriorityDisplayType)
            Me.mvarDisplayType = value
        End Set
    End Property

    ''' <summary>
    ''' Determines the index that is used to next device on the UI onscreen. This is only used for situations to
    ''' move the device to a specific part of the listing.
    ''' </summary>
    Public Property DisplayIndex As Integer
        Get
            Return Me.mvarDisplayIndex
        End Get
        Set(ByVal value As Integer)
            Me.mvarDisplayIndex = value
        End Set
    End Property

    ''' <summary>
    ''' mvarAssDevs and mvarSGPairs are left Nothing here and are created on first use. Several
    ''' members treat a Nothing list differently from an empty one.
    ''' </summary>
    Public Sub New()
        mvarVSPairs = New clsVSPairs
        mvarVGPairs = New clsVGPairs
        mvarButtonScripts = New Hashtable
        ' New devices start with this flag value, so dvMISC_Check reports that bit as set until it
        ' is cleared.
        mvarmisc = 4096
        mvarPlugExtraData = New HomeSeerAPI.PlugExtraData.clsPlugExtraData
    End Sub

    ''' <summary>
    ''' Infers or repairs this device's parent/feature relationship from associated-device lists, in
    ''' two stages within one call. A Not_Set value is resolved first, and the resulting value is
    ''' then checked once by the If/ElseIf chain further down. This can change other devices'
    ''' relationships and lists. Any exception is logged rather than thrown, and whatever was
    ''' changed before it stays changed.
    ''' </summary>
    Private Sub FixRootRelationship()

        Try

            ' Only Not_Set is resolved here. More than one associated device gives Parent_Root.
            ' Exactly one gives Child or Parent_Root, depending on the other device. None triggers
            ' a search of the whole device list.
            If Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Not_Set Then
                'Let's try our best to see if relationship is devices to act upon, check against associated devices
                WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " has an unknown relationship, attempting to determine type")
                If Me.mvarAssDevs IsNot Nothing AndAlso Me.mvarAssDevs.Count > 1 Then
                    'It has more than one, so it's at LEAST a device!
                    Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root
                    WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as Device")
                ElseIf Me.mvarAssDevs IsNot Nothing AndAlso Me.mvarAssDevs.Count = 1 Then
                    'Check if this single has an associated device pointing to it
                    Dim associatedDeviceRef As Integer = Me.mvarAssDevs(0)
                    If associatedDeviceRef > 0 Then
                        Dim associatedDevice = GetDeviceByRef(associatedDeviceRef)
                        If associatedDevice IsNot Nothing Then
                            ' Reads the other device through HSRelationshipRaw so its own repair
                            ' does not run and call back into this one. If the other device is
                            ' neither Parent_Root nor Child, this device stays Not_Set and the
                            ' chain below logs it as an unknown relationship.
                            If associatedDevice.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Parent_Root Then
                                'It's a feature!
                                Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Child
                                WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as feature")
                            ElseIf associatedDevice.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Child Then
                                'Parent device and this device is a feature!
                                Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root
                                WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as Device")
                            End If
                        Else
                            'There's no associated device pointing to this, so it's standalone device
                            WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as standalone legacy device")
                            Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                        End If
                    Else
                        'There's no associated device pointing to this, so it's standalone device
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as standalone legacy device")
                        Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                    End If

                Else
                    'No associated devices, check all devices to see if there's an associated device that references us
                    Dim bFoundKnownReference As Boolean = False
                    Dim devEnumerator As clsDeviceEnumeration = Nothing
                    ' Walks every device, so the cost grows with the device list. It only runs
                    ' while this device is still Not_Set with no associated devices.
                    devEnumerator = DV_Request(DeviceList_Request.Get_Enumerator)
                    Try
                        If devEnumerator IsNot Nothing Then
                            While devEnumerator.Finished = False
                                Dim dev As DeviceClass = devEnumerator.GetNext
                                ' HSAssociatedDevices never returns Nothing, because its getter
                                ' creates the list. A device references this one when its array
                                ' contains this HSRef.
                                If dev IsNot Nothing AndAlso dev.HSAssociatedDevices IsNot Nothing AndAlso dev.HSAssociatedDevices.Contains(Me.HSRef) Then
                                    'We know this device is referencing US
                                    If dev.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Parent_Root Then
                                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " was marked as standalone but we found a device (" & dev.HSRef.ToString & "), so marking as feature")
                                        Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Child

                                        ' Every referencing Parent_Root is added once. If several
                                        ' are found, this device ends with several entries, and
                                        ' the Child check further down turns it into Parent_Root
                                        ' in this same call.
                                        If Me.HSAssociatedDevices.Contains(dev.HSRef) = False Then
                                            Me.HSAssociatedDevice_Add(dev.HSRef)
                                            WriteMon("DEV-FEA FIX", "Device " & dev.HSRef.ToString & " has been added to us as a device reference in associated features")
                                        End If

                                        If bFoundKnownReference = True Then
                                            WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " was marked as standalone but we found multiple devices, which is incorrect, marking as feature anyway")
                                        End If

                                        bFoundKnownReference = True


                                    Else
                                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " was marked as standalone and we found another device that references us, but its not a device parent! ERROR!")

                                    End If
                                End If
                            End While

                        End If
                    Catch ex As Exception
                        Console.WriteLine("Error checking all devices for a device parent: " & ex.Message)
                    End Try

                    ' Also reached when the only devices referencing this one are not Parent_Root.
                    If bFoundKnownReference = False Then
                        'We didn't find any references to us via top level device search, so we should mark this device as a standalone legacy device
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " was set as UNSET, now set as standalone device since no device parent was found and it does not contain any associated features")
                        Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone

                    End If

                End If


            End If

            ' A value set by the stage above is validated here in the same call. A value changed
            ' inside this chain is not re-validated until the next call. For example, a Child with
            ' several entries becomes Parent_Root, and its features are checked on the next read.
            If mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root Then
                'This is a device that has features, make sure the relationship with child features is consistent

                If mvarAssDevs Is Nothing Then
                    'No associated devices, mark as standalone device
                    WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as standalone device")
                    ' A Nothing list demotes the device to Standalone. An empty list keeps
                    ' Parent_Root, because the loop below then has nothing to visit.
                    mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                Else
                    'A device type CAN have associated 
                    'features, check references
                    For Each aDev As Integer In mvarAssDevs
                        ' Entries below 1 and features that cannot be found are skipped and left
                        ' untouched.
                        If aDev > 0 Then
                            Dim feature = GetDeviceByRef(aDev)
                            If feature IsNot Nothing Then
                                ' A feature passes only if it is Child and its list holds exactly
                                ' one entry equal to this device's ref. Anything else is rewritten
                                ' below.
                                Dim bBadFeatureRef As Boolean = False

                                'Device has a feature, feature must point back to us or we have a data issue, so we will mark it as a feature and make feature MUST associate
                                If feature.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Child Then
                                    'Feature device, check if it points to us, if it doesn't then we have AN ISSUE!
                                    If feature.HSAssociatedDevices Is Nothing Then
                                        'Feature is NOT linked to a device, so mark this as bad!
                                        bBadFeatureRef = True
                                    Else
                                        'Features can ONLY have one parent
                                        If feature.HSAssociatedDevices.Count = 1 Then
                                            If feature.HSAssociatedDevices(0) <> Me.mvarref Then
                                                'it's linked to something else, bad!
                                                bBadFeatureRef = True
                                            End If
                                        Else
                                            bBadFeatureRef = True
                                        End If
                                    End If
                                ElseIf feature.HSRelationshipRaw <> HomeSeerAPI.Enums.eRelationship.Child Then
                                    bBadFeatureRef = True
                                End If

                                ' Rewrites the feature to Child with this device as its only
                                ' entry. These members do not call ChangedSetting, so the
                                ' feature's change set does not record the repair.
                                If bBadFeatureRef = True Then
                                    WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " now set as feature and the device parent has been added as a single associated device")
                                    feature.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Child
                                    feature.HSAssociatedDevice_ClearAll()
                                    feature.HSAssociatedDevice_Add(Me.mvarref)
                                End If

                            End If

                        End If
                    Next

                End If

            ElseIf mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone And (mvarAssDevs IsNot Nothing AndAlso mvarAssDevs.Count > 0) Then
                'Devices that are working as standalone devices should not normally have any associated devices
                'What typically happens is that legacy devices will point to a feature as their parent
                'This will essentially correct those kind of issues
                'OR this is a device that thinks it is a standalone when it has features

                If mvarAssDevs.Count = 1 Then
                    'It has one associated device, check if it has the same reference number as us
                    Dim associatedRef As Integer = mvarAssDevs(0)
                    ' Standalone with one entry. If the other device lists this one back, this
                    ' device takes the opposite role: Parent_Root there gives Child here, and
                    ' Child there gives Parent_Root here. Any other relationship there, no
                    ' reference back, or an entry below 1 clears this device's list and keeps
                    ' Standalone.
                    If associatedRef > 0 Then
                        Dim associatedDevice = GetDeviceByRef(associatedRef)
                        'Double check against the associated device's associated features
                        If associatedDevice IsNot Nothing AndAlso associatedDevice.HSAssociatedDevices IsNot Nothing AndAlso associatedDevice.HSAssociatedDevices.Count > 0 AndAlso associatedDevice.HSAssociatedDevices.Contains(Me.HSRef) Then
                            'There's an association back here, because this is a single associated thing, this device is a legacy device
                            'This means we're MEANT to be a feature mixed with device it would seem, this means this device only has ONE control
                            If associatedDevice.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Parent_Root Then
                                mvarRelationship = HomeSeerAPI.Enums.eRelationship.Child

                            ElseIf associatedDevice.HSRelationshipRaw = HomeSeerAPI.Enums.eRelationship.Child Then
                                mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root
                            Else
                                'This is our own doing, clear the associated devices array, because this is an error on HS's behalf
                                mvarAssDevs = New List(Of Integer)

                                'This is an error within HS that sometimes will happen where two or more devices point to another device as an associated device and there's an issue with the reference when one is moved (too fast)
                                'without a proper pause between the move to recalculate a proper normalization/sort and an error can occur

                            End If

                        Else
                            'The associated device does not reference us even though we think we're a feature
                            WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as standalone legacy device but has features, removing features")
                            mvarAssDevs = New List(Of Integer)
                        End If

                    Else
                        'associated ref for the device is 0 or less, we don't honor this!
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as standalone legacy device and associated device does not reference us, removing feature")
                        mvarAssDevs = New List(Of Integer)

                    End If

                Else
                    'Multiple associated devices, check if they reference us
                    Dim mustBeFeature As Boolean = True
                    ' mustBeFeature starts True. The first associated device whose list holds only
                    ' this HSRef sets it True and stops the loop. A device with zero or several
                    ' entries, or one that is not in the device list, sets it False. A device with
                    ' one entry naming another ref leaves it unchanged. Examples of the associated
                    ' devices' lists: [7],[this] gives True; [],[7] gives False; [7],[8] gives True.
                    For Each ref As Integer In mvarAssDevs
                        Dim associated = GetDeviceByRef(ref)
                        If associated IsNot Nothing AndAlso associated.HSAssociatedDevices IsNot Nothing AndAlso associated.HSAssociatedDevices.Count = 1 Then
                            If associated.HSAssociatedDevices(0) = Me.HSRef Then
                                mustBeFeature = True
                                Exit For
                            End If
                        Else
                            mustBeFeature = False
                        End If
                    Next

                    ' A True result makes this device Parent_Root. Its entries are then checked as
                    ' features on the next call, because this branch of the chain has already been
                    ' taken.
                    If mustBeFeature = True Then
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as standalone legacy device but has multiple associated features that reference this device, so setting as device parent")
                        mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root
                    End If
                End If

            ElseIf mvarRelationship = HomeSeerAPI.Enums.eRelationship.Child Then
                'Devices that are set as  a feature should ONLY EVER HAVE 1 parent
                If mvarAssDevs IsNot Nothing Then
                    If mvarAssDevs.Count > 1 Then
                        'ok, so this device might have an associated device that thinks it is a feature because it has a device for its children instead of it being an actual device
                        'this should be a device then and we'll check it in the second pass to make sure or mark a standalone maybe
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as feature but references more than one device, might acually be a device parent, setting as device parent and will check during second pass")
                        ' Only the relationship changes here. The list is kept, and these entries
                        ' are checked as features on the next call.
                        mvarRelationship = HomeSeerAPI.Enums.eRelationship.Parent_Root
                    ElseIf mvarAssDevs.Count = 1 Then
                        'The most normal conditions for a feature device where it has one and ONLY one parent
                        'Let's double check the associated device though
                        Dim dvParent = GetDeviceByRef(mvarAssDevs(0))
                        If dvParent IsNot Nothing Then
                            'Check if it actually has a match to us
                            Dim bHasReference As Boolean = False
                            ' This device's single entry is kept even when the parent does not
                            ' list it back. The next call then takes the Standalone-with-one-entry
                            ' branch, which clears the list because there is no reference back.
                            For Each featureRef As Integer In dvParent.HSAssociatedDevices
                                If featureRef = Me.HSRef Then
                                    bHasReference = True
                                    Exit For
                                End If
                            Next
                            If bHasReference = False Then
                                WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as feature but the associated device parent does not reference this feature, so setting as standalone legacy device")
                                Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                            End If
                        Else
                            'Device parent does not exist, so it must be standalone
                            WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as feature but does not reference a valid device parent, so setting as standalone legacy device")
                            Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                        End If
                    Else
                        'No parent, can't be a feature
                        WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as feature but does not referenc any device parent, setting as standalone legacy device")
                        ' An empty list and a Nothing list (below) both mean there is no parent,
                        ' so the device becomes Standalone.
                        Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                    End If

                Else
                    'No parent, can't be a feature
                    WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " is set as feature but does not referenc any device parent, setting as standalone legacy device")
                    Me.mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone
                End If
            ElseIf mvarRelationship = HomeSeerAPI.Enums.eRelationship.Standalone Then
                'no need for special checks for standalone
            Else
                'Unknown relationship
                WriteMon("DEV-FEA FIX", "Device " & Me.HSName & " has an unknown relationship type! Type: " & Me.mvarRelationship.ToString)
            End If

        Catch ex As Exception
            Console.WriteLine("Error in FixRootRelationship: " & ex.Message)
            WriteMon("DEV-FEA FIX", "Error: " & ex.Message)
        End Try

    End Sub

End Class
