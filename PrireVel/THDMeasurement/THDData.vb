' Holds the results of a total harmonic distortion measurement: one fundamental, an array of
' harmonics and an array of named THD values. Frequencies and levels are kept as strings, and each
' THD value is an Object with its own units string.
Namespace THDMeasurement
Public Class THDData
    Public Property Fundamental As Fundamental
    Public Property Harmonics() As Harmonic()
    Public Property THD() As THD()
End Class

Public Class Fundamental
    Public Property Frequency As String
    Public Property Index As Integer
    Public Property Level As String
    Public Property LeveldBc As String
End Class

Public Class Harmonic
    Public Property Frequency As String
    Public Property Index As Integer
    Public Property Level As String
    Public Property LeveldBc As String
End Class

Public Class THD
    Public Property Name As String
    Public Property Units As String
    Public Property Value As Object
End Class
End Namespace
