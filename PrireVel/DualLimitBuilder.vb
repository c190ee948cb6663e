''' <summary>
''' Converts two sets of limit-line nodes from the LimitLines array into string data and hands them
''' to the model as the upper and lower limit objects. Frequencies are scaled to Hz and levels are
''' shifted by the reference-level offset. In REL mode, the center frequency or display reference
''' level is subtracted. The string arrays are grown first, then filled, and only then are the
''' limits attached and passed to SetLimitObject in slots 0 and 1.
''' </summary>
Public Class DualLimitBuilder
    Inherits LimitBuilder
    Public Sub New(ByRef model As BaseDataModel)
        MyBase.New(model)
        model_ = model
    End Sub

    Public Overrides Sub Build(ByVal limitNodeCount() As Short, ByVal upperLimit As Object, _
    ByVal limitSettingsUpper As Object, ByVal lowerLimit As Object, _
    ByVal limitSettingsLower As Object, ByRef LimitLines(,,) As Single, ByVal refLevelOffset As Single)

        Dim i, j, m As Integer
        Dim k, maxNbNodes As Integer
        Dim limitVal As Double

        'Set Upper Limit String Array
        If limitNodeCount(0) > limitSettingsUpper.Control.Data.length Then
            limitSettingsUpper.Control.Data = New String(limitNodeCount(0) - 1) {}
            upperLimit.Data = New String(limitNodeCount(0) - 1) {}
            For i = 0 To limitNodeCount(0) - 1
                limitSettingsUpper.Control.Data(i) = New String("nan")
                upperLimit.Data(i) = New String("nan")
            Next
        End If

        'Set Lower Limit String Array 
        If limitNodeCount(1) > limitSettingsLower.Control.Data.length Then
            limitSettingsLower.Control.Data = New String(limitNodeCount(1) - 1) {}
            lowerLimit.Data = New String(limitNodeCount(1) - 1) {}
            For i = 0 To limitNodeCount(1) - 1
                limitSettingsLower.Control.Data(i) = New String("nan")
                lowerLimit.Data(i) = New String("nan")
            Next
        End If

        ' A limit is switched ON only when it has at least one node, and a zero count leaves its
        ' State as it was.
        If limitNodeCount(0) > 0 Then
            limitSettingsUpper.State = "ON"
            upperLimit.State = "ON"
        End If
        If limitNodeCount(1) > 0 Then
            limitSettingsLower.State = "ON"
            lowerLimit.State = "ON"
        End If

        j = 0 : k = 0 : m = 0
        ' Pass m = 0 fills the upper limit from LimitLines(0, ...), and pass m = 1 fills the lower
        ' limit from LimitLines(1, ...). Node j is written to slot i.
        Do
            maxNbNodes = limitNodeCount(m)
            For i = k To maxNbNodes - 1
                Format(i, "") ' Frequency index STRING conversion
                If j < limitNodeCount(m) Then
                    'number of nodes loaded from .dis file
                    limitVal = LimitLines(m, 0, j)    'Axis conversion Mhz to Hz
                    ' For example, 100 becomes 100,000,000, and in REL mode with a CenterFrequency
                    ' of 90,000,000 the stored string is "10000000".
                    limitVal = limitVal * 1000000     'Axis conversion Mhz to Hz
                    If m = 0 Then
                        If limitSettingsUpper.Control.mode = "REL" Then
                            limitVal = limitVal - model_.GetSpectrumSetting("CenterFrequency").value
                        End If
                        limitSettingsUpper.Control.Data(i) = CStr(limitVal)
                    Else
                        If limitSettingsLower.Control.mode = "REL" Then
                            limitVal = limitVal - model_.GetSpectrumSetting("CenterFrequency").value
                        End If
                        limitSettingsLower.Control.Data(i) = CStr(limitVal)
                    End If

                    limitVal = LimitLines(m, 1, j)  'Limit value conversion
                    ' For example, -30 with an offset of 5 gives -25, and in REL mode with a
                    ' DisplayReferenceLevel of -10 the stored string is "-15".
                    limitVal = limitVal + refLevelOffset
                    If m = 0 Then
                        If upperLimit.mode = "REL" Then
                            limitVal = limitVal - model_.GetSpectrumSetting("DisplayReferenceLevel").value
                        End If
                        upperLimit.Data(i) = CStr(limitVal)
                    Else
                        If lowerLimit.mode = "REL" Then
                            limitVal = limitVal - model_.GetSpectrumSetting("DisplayReferenceLevel").value
                        End If
                        lowerLimit.Data(i) = CStr(limitVal)
                    End If
                    j = j + 1
                End If
            Next
            ' j is reset so the lower pass reads its nodes from index 0.
            j = 0
            m = m + 1
        Loop While m < 2

        ' The filled limit data is attached to its settings object before the model receives it.
        limitSettingsUpper.Upper = upperLimit
        limitSettingsLower.Lower = lowerLimit
        model_.SetLimitObject(limitSettingsUpper, 0)
        model_.SetLimitObject(limitSettingsLower, 1)
    End Sub
End Class
