''' <summary>
''' String keys for marker settings. Each constant's value equals its own name, so code can use
''' MarkerSettingIds members instead of literal strings.
''' </summary>
Public Class MarkerSettingIds
    Public Const MarkerTrace As String = "MarkerTrace"
    Public Const MarkerPositionZeroSpan As String = "MarkerPositionZeroSpan"
    Public Const MarkerDisplayValue As String = "MarkerDisplayValue"
    Public Const MarkerState As String = "MarkerState"
    Public Const MarkerFunction As String = "MarkerFunction"
    Public Const MarkerPosition As String = "MarkerPosition"
    Public Const MarkerReference As String = "MarkerReference"
    Public Const MarkerValue As String = "MarkerValue"
    Public Const MarkerDeltaState As String = "MarkerDeltaState"
    Public Const MarkerMode As String = "MarkerMode"
End Class
