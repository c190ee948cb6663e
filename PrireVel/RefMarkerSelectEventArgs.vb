''' <summary>
''' Event data with the marker number, screen point and popup width for choosing a reference marker,
''' all set by the constructor.
''' </summary>
Public Class RefMarkerSelectEventArgs
    Inherits EventArgs

    Public Sub New(ByVal mkrNum As Integer, ByVal location As Point, ByVal width As Integer)
        MyClass.Location = location
        MyClass.MarkerNumber = mkrNum
        MyClass.PopupWidth = width
    End Sub

    Public Property MarkerNumber() As Integer
    Public Property Location() As Point
    Public Property PopupWidth() As Integer

End Class
