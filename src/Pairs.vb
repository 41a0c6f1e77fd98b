''' <summary>
''' The value/status pairs of a device: the status text shown for a value or a range of values.
''' </summary>
<Serializable()>
Public Class clsVSPairs

    Private mvarPairs As New List(Of HomeSeerAPI.VSVGPairs.VSPair)

    ''' <summary>
    ''' Stores pair, in place of a stored pair of the same ePairStatusControl with the same single
    ''' value or the same range.
    ''' </summary>
    Public Sub SetValue(ByVal pair As HomeSeerAPI.VSVGPairs.VSPair)
        Dim i As Integer = mvarPairs.FindIndex(Function(p) p.ControlStatus = pair.ControlStatus AndAlso SameValueOrRange(p, pair))
        If i < 0 Then mvarPairs.Add(pair) Else mvarPairs(i) = pair
    End Sub

    ''' <summary>
    ''' Returns the stored pair of that kind (a Both pair answers either kind) whose single value
    ''' equals value or whose range holds it, else Nothing.
    ''' </summary>
    Public Function GetPairByValue(ByVal value As Double, ByVal kind As HomeSeerAPI.ePairStatusControl) As HomeSeerAPI.VSVGPairs.VSPair
        For Each p As HomeSeerAPI.VSVGPairs.VSPair In mvarPairs
            If p.ControlStatus = kind OrElse p.ControlStatus = HomeSeerAPI.ePairStatusControl.Both Then
                If p.PairType = HomeSeerAPI.VSVGPairs.VSVGPairType.Range Then
                    If value >= p.RangeStart AndAlso value <= p.RangeEnd Then Return p
                ElseIf p.Value = value Then
                    Return p
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True when a and b (VSPair or VGPair) are single values with the same value, or ranges with
    ''' the same ends.
    ''' </summary>
    Friend Shared Function SameValueOrRange(ByVal a As Object, ByVal b As Object) As Boolean
        If a.PairType <> b.PairType Then Return False
        If a.PairType = HomeSeerAPI.VSVGPairs.VSVGPairType.Range Then Return a.RangeStart = b.RangeStart AndAlso a.RangeEnd = b.RangeEnd
        Return a.Value = b.Value
    End Function

End Class

''' <summary>
''' The value/graphic pairs of a device: the image shown for a value or a range of values.
''' </summary>
<Serializable()>
Public Class clsVGPairs

    Private mvarPairs As New List(Of HomeSeerAPI.VSVGPairs.VGPair)

    ''' <summary>
    ''' Stores pair, in place of a stored pair with the same single value or the same range.
    ''' </summary>
    Public Sub SetValue(ByVal pair As HomeSeerAPI.VSVGPairs.VGPair)
        Dim i As Integer = mvarPairs.FindIndex(Function(p) clsVSPairs.SameValueOrRange(p, pair))
        If i < 0 Then mvarPairs.Add(pair) Else mvarPairs(i) = pair
    End Sub

    ''' <summary>
    ''' All stored pairs, in the order they were first stored.
    ''' </summary>
    Public ReadOnly Property Pairs() As HomeSeerAPI.VSVGPairs.VGPair()
        Get
            Return mvarPairs.ToArray
        End Get
    End Property

End Class
