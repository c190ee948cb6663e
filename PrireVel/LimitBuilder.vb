''' <summary>
''' Base for building limit lines from a data model. Build is Overridable and empty here, so only a
''' subclass fills LimitLines, which is passed by reference.
''' </summary>
Public Class LimitBuilder
    Protected model_ As BaseDataModel
    Public Sub New(model As BaseDataModel)
        Me.model_ = model
    End Sub

    Public Overridable Sub Build(ByVal limitNodeCount() As Short, _
        ByVal upperLimit As Object, ByVal limitSettingsUpper As Object, _
        ByVal lowerLimit As Object, ByVal limitSettingsLower As Object, _
        ByRef LimitLines As Single(,,), _
        ByVal refLevelOffset As Single)

    End Sub
End Class
