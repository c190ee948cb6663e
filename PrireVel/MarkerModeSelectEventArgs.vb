' Event data with the marker number, screen location and popup width for choosing a marker mode.
' Mode and Cancelled are not set by the constructor.
Imports PrireVel.IXREMEX

Public Class MarkerModeSelectEventArgs
    Inherits EventArgs

    Public Sub New(ByVal mkrNum As Integer, ByVal location As Point, ByVal width As Integer)
        MyClass.MarkerNumber = mkrNum
        MyClass.Location = location
        MyClass.PopupWidth = width
    End Sub

    Public Property MarkerNumber() As Integer
    Public Property Mode() As MarkerMode
    Public Property Location() As Point
    Public Property Cancelled() As Boolean
    Public Property PopupWidth() As Integer
End Class
