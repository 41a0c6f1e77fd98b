' Stand-in for the host application's API, which can't be had here: only the types and members that
' DeviceClass calls. The host program itself is not rebuilt; StandInHost (stubs/StandInHost) plays it.

Namespace HomeSeerAPI

    ''' <summary>
    ''' The handle a plug-in holds on the host: reads a device and writes its properties LIVE.
    ''' </summary>
    Public Interface IHSApplication
        Function GetDeviceByRef(ByVal dvRef As Integer) As Object
        Sub DeviceProperty_Int(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As Integer)
        Sub DeviceProperty_String(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As String)
        Sub DeviceProperty_StrArray(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As String())
        Sub DeviceProperty_Boolean(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As Boolean)
        Sub DeviceProperty_Date(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As Date)
        Sub DeviceProperty_DevType(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As DeviceTypeInfo_m.DeviceTypeInfo)
        Sub DeviceProperty_PlugData(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As PlugExtraData.clsPlugExtraData)
        Sub DeviceProperty_dvMISC(ByVal dvRef As Integer, ByVal prop As Enums.eDeviceProperty, ByVal value As Enums.dvMISC)
    End Interface

    Public Enum ePairStatusControl
        Status
        Control
        Both
    End Enum

    Namespace Enums

        Public Enum eRelationship
            Not_Set
            Parent_Root
            Standalone
            Child
        End Enum

        Public Enum eDeviceProperty
            AdditionalDisplayData
            Address
            AssociatedDevices_Add
            AssociatedDevices_ClearAll
            AssociatedDevices_Remove
            Attention
            Can_Dim
            Code
            Dev_Type_String
            DeviceType
            Image
            ImageLarge
            [Interface]
            InterfaceInstance
            Last_Change
            LinkedDevice
            Location
            Location2
            MISC_Clear
            MISC_Set
            Name
            OLD_Values
            PlugExtraData
            Ref
            Relationship
            ScaleText
            ScriptFunc
            ScriptName
            Status_Support
            StringSelected
            UserAccess
            UserNote
            VoiceCommand
        End Enum

        ''' <summary>
        ''' Bit flags of a device's Misc value; callers pass the bits as numbers.
        ''' </summary>
        <Flags()>
        Public Enum dvMISC As UInteger
            None = 0
        End Enum

    End Namespace

    Namespace DeviceTypeInfo_m
        <Serializable()>
        Public Class DeviceTypeInfo
            Public Enum eDeviceAPI
                No_API
            End Enum
            Public Device_API As eDeviceAPI
        End Class
    End Namespace

    Namespace PlugExtraData
        <Serializable()>
        Public Class clsPlugExtraData
        End Class
    End Namespace

    Namespace VSVGPairs

        Public Enum VSVGPairType
            SingleValue
            Range
        End Enum

        ''' <summary>
        ''' A value-status pair: the status text shown for one value or a range of values.
        ''' </summary>
        <Serializable()>
        Public Class VSPair
            Public ReadOnly ControlStatus As ePairStatusControl
            Public PairType As VSVGPairType
            Public Status As String = ""
            Public Value As Double
            Public RangeStart As Double
            Public RangeEnd As Double
            Public RangeStatusDecimals As Integer

            Public Sub New(ByVal kind As ePairStatusControl)
                ControlStatus = kind
            End Sub
        End Class

        ''' <summary>
        ''' A value-graphic pair: the image shown for one value or a range of values.
        ''' </summary>
        <Serializable()>
        Public Class VGPair
            Public PairType As VSVGPairType
            Public Value As Double
            Public RangeStart As Double
            Public RangeEnd As Double
            Public Graphic As String = ""
        End Class

    End Namespace

End Namespace

Namespace HomeSeer.PluginSdk.Devices

    ''' <summary>
    ''' The graphic shown for a value or range, with the control use it serves.
    ''' </summary>
    <Serializable()>
    Public Class StatusGraphic
        Public Value As Double
        Public IsRange As Boolean
        Public RangeMin As Double
        Public RangeMax As Double
        Public ControlUse As Integer
        Public Graphic As String = ""
    End Class

End Namespace
