''' <summary>
''' Builds one combined pair of limit lines: upper nodes first, then lower nodes, all in arrays
''' reached through the upper settings object.
''' </summary>
Public Class SingleLimitBuilder
    Inherits LimitBuilder
    Sub New(ByRef model As BaseDataModel)
        MyBase.New(model)
    End Sub
    ''' <summary>
    ''' The limit arguments are Object, so their members are resolved late at run time.
    ''' limitNodeCount(0) is the upper node count and limitNodeCount(1) the lower one. LimitLines(k,
    ''' 0, i) is a node frequency and LimitLines(k, 1, i) its amplitude, with k = 0 for upper and 1
    ''' for lower.
    ''' </summary>
    Overrides Sub Build(limitNodeCount() As Short, upperLimit As Object, limitSettingsUpper As Object, lowerLimit As Object, limitSettingsLower As Object, ByRef LimitLines(,,) As Single, refLevelOffset As Single)

        Dim j As Integer = 0
        Dim hLim_Cntr As Integer = 0
        Dim vLim_Cntr As Integer = 0

        ' Arrays only ever grow here. When one is already long enough, its old contents stay and
        ' are overwritten in place below.
        If limitNodeCount(0) > limitSettingsUpper.Control.Data.length Then

            limitSettingsUpper.Control.Data = New String(limitNodeCount(0) - 1) {}

            upperLimit.Data = New String(limitNodeCount(0) - 1) {}  'Create the upper limit array to the equivalent size Upper Horizontal line
            For j = 0 To limitNodeCount(0) - 1 Step 1
                limitSettingsUpper.Control.Data(j) = "nan"
                upperLimit.Data(j) = "nan"
            Next
        End If

        If limitNodeCount(1) > limitSettingsLower.Control.Data.length Then

            limitSettingsLower.Control.Data = New String(limitNodeCount(1) - 1) {}
            lowerLimit.Data = New String(limitNodeCount(1) - 1) {}  'Create the lower limit array to the equivalent size 
            For j = 0 To limitNodeCount(1) - 1 Step 1
                limitSettingsLower.Control.Data(j) = "nan"
                lowerLimit.Data(j) = "nan"
            Next
        End If
        ' Both counts become the sum of the two node counts, because the two passes write ranges
        ' that follow each other. For example, 3 upper and 2 lower nodes give 5 for each.
        Dim upperElements As Integer = limitNodeCount(0)
        Dim lowerElements As Integer = limitNodeCount(1)
        lowerElements += limitNodeCount(0)
        upperElements += limitNodeCount(1)

        If upperElements > upperLimit.Data.Length Then
            upperLimit.Data = New String(upperElements - 1) {}
            For j = 0 To upperElements - 1 Step 1
                upperLimit.Data(j) = "nan"
            Next j
        End If

        If lowerElements > lowerLimit.Data.Length Then
            lowerLimit.Data = New String(lowerElements - 1) {}
            For j = 0 To lowerElements - 1 Step 1
                lowerLimit.Data(j) = "nan"
            Next j
        End If
        Dim maxElements As Integer = 0
        If upperElements > lowerElements Then
            maxElements = upperElements
        Else
            maxElements = lowerElements
        End If

        ' The frequency array is shared by both passes, so it needs the combined length. The
        ' second pass runs up to its length.
        If maxElements > limitSettingsUpper.Control.Data.length Then
            limitSettingsUpper.Control.Data = New String(maxElements - 1) {}
            For j = 0 To maxElements - 1 Step 1
                limitSettingsUpper.Control.Data(j) = "nan"
            Next j
        End If


        'create the upper and lower limit lines

        ' We only show the limit lines if the number of nodes has been set
        ' to something other than zero.
        If limitNodeCount(0) > 0 Then
            limitSettingsUpper.State = "ON"  'Turn on the upper limit check. 
            upperLimit.State = "ON"
        End If
        If limitNodeCount(1) > 0 Then
            limitSettingsLower.State = "ON"
            lowerLimit.State = "ON"
        End If

        Dim limCntrNextMin As Integer = 0 ' this is a lower bound, initialized as 0 just to initialize it someplace.
        Dim limCntrNextMax As Integer = limitNodeCount(0) ' this is an upper bound
        Dim lY As Double

        ' Pass k = 0 fills the upper line from index 0. Pass k = 1 continues where the first
        ' stopped, so lower entries follow the upper ones.
        For k As Integer = 0 To 1 Step 1

            For vLim_Cntr = limCntrNextMin To limCntrNextMax - 1 Step 1


                Format(vLim_Cntr, "")

                ' Each index takes the next node while nodes remain. The
                ' others get "nan" in the frequency array only, and the amplitude arrays keep what
                ' they held.
                If hLim_Cntr < limitNodeCount(k) Then
                    'create the Upper Horizontal lines
                    If hLim_Cntr < limitNodeCount(k) Then

                        lY = LimitLines(k, 0, hLim_Cntr)

                        ' Single.MinValue marks a node with no value, which becomes "nan" rather
                        ' than a number.
                        If lY <> Single.MinValue Then
                            ' Scaled by one million, so 2.4 becomes 2400000. The upper settings'
                            ' mode decides relative frequency for both passes.
                            lY = lY * 1000000
                            If limitSettingsUpper.Control.mode = "REL" Then
                                lY = lY - Me.model_.GetSpectrumSetting(SpectrumSettingIds.CenterFrequency).value
                            End If
                            limitSettingsUpper.Control.Data(vLim_Cntr) = CStr(lY)
                        Else
                            limitSettingsUpper.Control.Data(vLim_Cntr) = "nan"
                        End If


                        ' create the upper horizontal lines.
                        lY = LimitLines(k, 1, hLim_Cntr)
                        If lY <> Single.MinValue Then
                            ' The offset is added before any relative subtraction. For example,
                            ' -20 with offset 5 and reference level -10 in REL mode gives -5.
                            lY = lY + refLevelOffset
                            If k = 0 Then
                                If upperLimit.mode = "REL" Then
                                    lY = lY - model_.GetSpectrumSetting(SpectrumSettingIds.DisplayReferenceLevel).value
                                End If

                                upperLimit.Data(vLim_Cntr) = CStr(lY)
                            Else
                                If lowerLimit.mode = "REL" Then
                                    lY = lY - model_.GetSpectrumSetting(SpectrumSettingIds.DisplayReferenceLevel).value
                                End If

                                lowerLimit.Data(vLim_Cntr) = CStr(lY)
                            End If
                        Else
                            ' no valid amplitude value for the set of limit lines for horizontal lines
                            ' at the previous point.

                            If k = 0 Then
                                upperLimit.Data(vLim_Cntr) = "nan"
                            Else
                                lowerLimit.Data(vLim_Cntr) = "nan"
                            End If
                        End If

                        hLim_Cntr += 1
                    End If

                Else
                    limitSettingsUpper.Control.Data(vLim_Cntr) = "nan"
                End If
            Next

            ' After the loop completes, vLim_Cntr equals the previous upper bound, even when the
            ' loop ran zero times. The lower pass therefore starts right after the upper entries.
            limCntrNextMin = vLim_Cntr
            hLim_Cntr = 0
            limCntrNextMax = limitSettingsUpper.Control.Data.length
        Next k
        ' Only the upper settings object goes to the model, so the lower line reaches it through
        ' this Lower property.
        limitSettingsUpper.Upper = upperLimit
        limitSettingsUpper.Lower = lowerLimit

        model_.SetLimitObject(limitSettingsUpper, 0)
    End Sub

End Class
