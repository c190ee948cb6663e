' Event data naming the selected row's index and that row's marker mode, both taken from the
' constructor.
Imports PrireVel.IXREMEX

Public Class RowSelectionEventArgs
    Inherits EventArgs

    Public Sub New(ByVal selRow As Integer, ByVal markerMode As MarkerMode)
        MyClass.SelectedRowIndex = selRow
        MyClass.SelectedRowType = markerMode
    End Sub

    Public Property SelectedRowIndex() As Integer
    Public Property SelectedRowType() As MarkerMode
End Class
