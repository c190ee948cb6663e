''' <summary>
''' The spectrum view's presets: the same files as Preset, whose markers also keep their
''' reference marker (Ref).
''' </summary>
Public Class IXREMEXPreset
    Inherits Preset

    Public Overloads Sub AddMarkerElement(ByVal markerName As String, ByVal value As Double, ByVal point As Single, ByVal power As Double, ByVal state As Integer, ByVal ref As Integer)
        AddMarker("Marker", markerName, value, point, power, state, ref)
    End Sub

    Public Overloads Sub GetMarkerValues(ByVal markerName As String, ByRef value As Double, ByRef point As Single, ByRef power As Single, ByRef state As Integer, ByRef ref As Integer)
        ref = 0
        GetMarker("Marker", markerName, value, point, power, state, ref)
    End Sub

End Class
