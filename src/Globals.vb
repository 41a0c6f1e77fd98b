''' <summary>
''' Process-wide state and helpers that the device classes share.
''' </summary>
Public Module Globals

    ''' <summary>
    ''' Nothing until the host puts its one entry in it. With exactly one entry, every X(hs) member of
    ''' DeviceClass works on that object itself.
    ''' </summary>
    Public gInHomeSeer As Collection = Nothing

    ''' <summary>
    ''' When True, every read of HSRelationship repairs parent/feature relationships.
    ''' </summary>
    Public gParentChildFixEnable As Boolean = False

    ''' <summary>
    ''' True while the host loads its devices.
    ''' </summary>
    Public gStartingUp As Boolean = False

    ''' <summary>
    ''' Writes one line holding the message type and the message to the console.
    ''' </summary>
    Public Sub WriteMon(ByVal type As String, ByVal message As String)
        Console.WriteLine(type & ": " & message)
    End Sub

    Public Function StringIsNullOrEmpty(ByVal s As String) As Boolean
        Return String.IsNullOrEmpty(s)
    End Function

    ''' <summary>
    ''' Returns the n-th field (from 1) of s split on separator, or "" where there is none.
    ''' Example: MidString("1...99", 2, "...") gives "99".
    ''' </summary>
    Public Function MidString(ByVal s As String, ByVal n As Integer, ByVal separator As String) As String
        Dim fields() As String = Split(s, separator)
        If n < 1 OrElse n > fields.Length Then Return ""
        Return fields(n - 1)
    End Function

    ''' <summary>
    ''' Where the device has no small image, it takes the large one.
    ''' </summary>
    Public Sub CheckSmallDeviceImage(ByVal dv As DeviceClass)
        If dv.HSImage = "" Then dv.HSImage = dv.HSImageLarge
    End Sub

End Module
