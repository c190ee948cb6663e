' Fills a graph box's default axis range from the loaded measurement, then renders, saves and
' prints graphs. Three routines set the X range from the first and last Freq or Distance sample
' and pick Y limits by GraphType: two read limits through raptorAdapter and compile empty unless
' CONFIG differs from "ASCOM", while GetDefaultScaleFromFile reads named keys from the TraceData
' text. Each routine refreshes RLMagTop and RLMagBot, then either turns on bAutoScale when both Y
' limits are zero, or derives a ten-division step and may copy the defaults into the live range.
' GetPreview redirects CurrentFile and iPreviewMode to draw a file into ctlBitmap, and
' Preview2File saves that bitmap and then restores and reloads the previous file.
#If CONFIG <> "ASCOM" Then
Imports Raptor
#End If
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Microsoft.VisualBasic.FileIO

Partial Public Class SMCAAView
    Inherits UserControl


    'grab raptor data
    Private Sub RaptorCAAGetDefaultScaleFromFile(ByRef gBox As GraphBox, ByVal SetFromDefault As Boolean)
#If CONFIG <> "ASCOM" Then

        ' Get Frequency / Distance ends from file
        Dim ch As Integer = If(gBox.channelNumber > 0 And raptorAdapter.TotalTraceCount > 1, 1, 0)

        ' On AppVersion 5 and above the distance modes take their X range from the Distance array
        ' and all other modes from Freq. Only the first and last elements are read, so the chosen
        ' array must hold at least one element or the index throws.
        If AppVersion >= 5 Then
            If gBox.GraphType = DrawModes.DistRL Or gBox.GraphType = DrawModes.DistSWR Then
                gBox.DefMinX = MyData.Distance(0)
                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
            Else
                gBox.DefMinX = MyData.Freq(0)
                gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
            End If
        Else
            gBox.DefMinX = MyData.Freq(0)
            gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
        End If

        ' Most modes read top and bottom for channel ch, which is 1 only when channelNumber is
        ' positive and more than one trace exists. Rho, Time and the Else branch always ask for
        ' channel 0.
        Select Case gBox.GraphType
            Case DrawModes.Smith
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.Smith)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.Smith)
            Case DrawModes.Real, DrawModes.Imaginary
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.ReturnLoss
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.ReturnLoss)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.ReturnLoss)
            Case DrawModes.milliRho ' RLMagTop and RLMagBot are milli-rho
                ' milliRho ignores the file and always spans 0 to 1000.
                gBox.DefMaxY = 1000
                gBox.DefMinY = 0
            Case DrawModes.VSWR
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.SWR)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.SWR)
            Case DrawModes.CableLoss
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.CableLoss)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.CableLoss)
            Case DrawModes.Phase
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.Phase)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.Phase)
            Case DrawModes.LogMag
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.Rho
                ' The SWR limit is divided by 1000 and then turned into a reflection coefficient
                ' with (SWR-1)/(SWR+1). For example, 3000 gives SWR 3 and rho 0.5, and 1000 gives
                ' SWR 1 and rho 0.
                gBox.DefMaxY = rVal(raptorAdapter.GetGraphTop(0, GraphType.SWR)) / 1000
                ' DefMaxY briefly holds the SWR value and is overwritten in place, so these two
                ' lines must stay in this order.
                gBox.DefMaxY = (gBox.DefMaxY - 1) / (gBox.DefMaxY + 1)

                gBox.DefMinY = rVal(raptorAdapter.GetGraphBottom(0, GraphType.SWR)) / 1000
                gBox.DefMinY = (gBox.DefMinY - 1) / (gBox.DefMinY + 1)

            Case DrawModes.GroupDelay
                ' Group delay limits come from the sphScales fields rather than the adapter.
                gBox.DefMinY = sphScales.GD_S11_MAG_BOTTOM
                gBox.DefMaxY = sphScales.GD_S11_MAG_TOP
            Case DrawModes.Time
                ' Time reuses the return loss limits of channel 0.
                gBox.DefMaxY = rVal(raptorAdapter.GetGraphTop(0, GraphType.ReturnLoss))
                gBox.DefMinY = rVal(raptorAdapter.GetGraphBottom(0, GraphType.ReturnLoss))
            Case DrawModes.DistRL
                ' Besides its Y limits, this case rewrites both the default and the live X range
                ' with the distance endpoints. This matters below AppVersion 5, where the earlier
                ' block used Freq, and the live range changes even when SetFromDefault is False.
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch, GraphType.DTFReturnLoss)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch, GraphType.DTFReturnLoss)

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.DistSWR
                ' DistSWR calls GetGraphTop and GetGraphBottom with the channel alone and no graph
                ' type.
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch)

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.TwoPortGain ' - 2 port gain
                gBox.DefMaxY = rVal(sphScales.IG_MAG_TOP)
                gBox.DefMinY = rVal(sphScales.IG_MAG_BOTTOM)
            Case DrawModes.TwoPortPhase ' - 2 port phase
                ' The phase limits are divided by 1000 after parsing.
                gBox.DefMaxY = rVal(sphScales.IG_PHASE_TOP) / 1000
                gBox.DefMinY = rVal(sphScales.IG_PHASE_BOTTOM) / 1000
            Case DrawModes.TwoPortRho ' - 2 port rho
                gBox.DefMaxY = rVal(sphScales.IG_MAG_TOP)
                ' The gain limit in dB is turned into a linear ratio with 10^(dB/20). For example,
                ' -20 dB gives 0.1 and 0 dB gives 1.
                gBox.DefMaxY = 10 ^ (gBox.DefMaxY / 20)

                gBox.DefMinY = rVal(sphScales.IG_MAG_BOTTOM)
                gBox.DefMinY = 10 ^ (gBox.DefMinY / 20)
            Case DrawModes.TwoPortGroupDelay ' - 2 port Group Delay
                gBox.DefMaxY = rVal(sphScales.GD_S21_MAG_TOP)
                gBox.DefMinY = rVal(sphScales.GD_S21_MAG_BOTTOM)
            Case Else ' What do we do for others like DriveLevel???
                ' Any mode not listed falls back to the channel 0 return loss limits.
                gBox.DefMaxY = raptorAdapter.GetGraphTop(0, GraphType.ReturnLoss)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(0, GraphType.ReturnLoss)
        End Select

        ' These fields are refreshed from the TraceData text whatever the mode is, and narrowed to
        ' Single.
        RLMagTop = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , "")))
        RLMagBot = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", ,, "")))

        ' Only both limits being zero counts as having no scale. In that case autoscale is turned
        ' on and the routine returns before DefStepY and the live range are touched, so DefStepY
        ' keeps its earlier value. A single zero limit still passes.
        If gBox.DefMaxY = 0 And gBox.DefMinY = 0 Then
            bAutoScale = True
            Exit Sub
        Else
            ' The Y range is split into ten steps, and Abs keeps the step positive when the limits
            ' are inverted. For example, top 0 and bottom -50 give a step of 5.
            gBox.DefStepY = Abs(gBox.DefMaxY - gBox.DefMinY) / 10
        End If

        ' When SetFromDefault is False, only the defaults change and bAutoScale keeps its current
        ' value. The distance modes have already overwritten the live X range above.
        If SetFromDefault = True Then
            bAutoScale = False
            gBox.MinY = gBox.DefMinY
            gBox.MaxY = gBox.DefMaxY
            gBox.MinX = gBox.DefMinX
            gBox.MaxX = gBox.DefMaxX
            gBox.StepY = gBox.DefStepY
        End If
#End If
    End Sub

    'grab vna data
    Private Sub RaptorVNAGetDefaultScaleFromFile(ByRef gBox As GraphBox, ByVal SetFromDefault As Boolean)
        ' Get Frequency / Distance ends from file
#If CONFIG <> "ASCOM" Then
        ' Channel numbers above 0 collapse to 1, or to 0 when the file holds a single trace.
        Dim ch As Integer = If(gBox.channelNumber > 0 And raptorAdapter.TotalTraceCount > 1, 1, 0)

        ' The X range follows the same Distance or Freq endpoint rule as the routine above.
        If AppVersion >= 5 Then
            If gBox.GraphType = DrawModes.DistRL Or gBox.GraphType = DrawModes.DistSWR Then
                gBox.DefMinX = MyData.Distance(0)
                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
            Else
                gBox.DefMinX = MyData.Freq(0)
                gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
            End If
        Else
            gBox.DefMinX = MyData.Freq(0)
            gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
        End If

        ' Unlike the routine above, most modes here use VNAGraphTop and VNAGraphBottom for channel
        ' ch. CableLoss uses GetGraphTop, and several modes parse TraceData keys instead of asking
        ' the adapter.
        Select Case gBox.GraphType
            Case DrawModes.LinearMag
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.ReturnLoss
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.milliRho 'RLMagTop and RLMagBot are milli-rho
                gBox.DefMaxY = 1000
                gBox.DefMinY = 0
            Case DrawModes.VSWR
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.CableLoss
                gBox.DefMaxY = raptorAdapter.GetGraphTop(ch)
                gBox.DefMinY = raptorAdapter.GetGraphBottom(ch)
            Case DrawModes.Phase
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.LogMag
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
            Case DrawModes.Rho
                ' The Rho limits come from the SWR_MAG keys in TraceData and go through the same
                ' conversion. For example, "2000" gives SWR 2 and rho about 0.333.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SWR_MAG_TOP", , , "")) / 1000
                gBox.DefMaxY = (gBox.DefMaxY - 1) / (gBox.DefMaxY + 1)

                gBox.DefMinY = rVal(ExtractParameter(TraceData, "SWR_MAG_BOTTOM", , , "")) / 1000
                gBox.DefMinY = (gBox.DefMinY - 1) / (gBox.DefMinY + 1)
            Case DrawModes.GroupDelay
                ' The text "- -" marks a missing value, which falls back to a top of 10. Any other
                ' text goes through Val and is divided by 1000, so "5000" gives 5, and non-numeric
                ' text gives 0.
                Dim tmpStr As String = ExtractParameter(TraceData, "GD_S11_MAG_TOP", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMaxY = 10
                Else
                    gBox.DefMaxY = Val(tmpStr) / 1000
                End If

                ' The bottom limit follows the same rule, with -10 as its fallback.
                tmpStr = ExtractParameter(TraceData, "GD_S11_MAG_BOTTOM", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMinY = -10
                Else
                    gBox.DefMinY = Val(tmpStr) / 1000
                End If
            Case DrawModes.Time
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.DistRL
                ' The return loss distance limits are used as parsed, while the SWR distance
                ' limits below are divided by 1000.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_DIST_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_DIST_BOTTOM", , , ""))

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.DistSWR
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SWR_DIST_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "SWR_DIST_BOTTOM", , , "")) / 1000

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.TwoPortGain  ' - 2 port gain
                ' When DPlatform is set, the gain limits come from the SCALE keys instead of the
                ' IG_MAG keys.
                If MyData.DPlatform = True Then
                    gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SCALE_TOP", , , ""))
                    gBox.DefMinY = rVal(ExtractParameter(TraceData, "SCALE_BOTTOM", , , ""))
                Else
                    gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_MAG_TOP", , , ""))
                    gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_MAG_BOTTOM", , , ""))
                End If
            Case DrawModes.TwoPortPhase  ' - 2 port phase
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_PHASE_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_PHASE_BOTTOM", , , "")) / 1000
            Case DrawModes.TwoPortRho  ' - 2 port rho
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_MAG_TOP", , , ""))
                ' This uses the same dB to linear conversion as above, now applied to the IG_MAG
                ' text values.
                gBox.DefMaxY = 10 ^ (gBox.DefMaxY / 20)

                gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_MAG_BOTTOM", , , ""))
                gBox.DefMinY = 10 ^ (gBox.DefMinY / 20)
            Case DrawModes.TwoPortGroupDelay  ' - 2 port Group Delay
                ' The S21 group delay limits use the same "- -" fallbacks of 10 and -10.
                Dim tmpStr As String = ExtractParameter(TraceData, "GD_S21_MAG_TOP", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMaxY = 10
                Else
                    gBox.DefMaxY = Val(tmpStr) / 1000
                End If

                tmpStr = ExtractParameter(TraceData, "GD_S21_MAG_BOTTOM", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMinY = -10
                Else
                    gBox.DefMinY = Val(tmpStr) / 1000
                End If
            ' These modes leave DefMaxY and DefMinY untouched. Whatever an earlier call stored
            ' stays in place, and the zero test below checks those old values.
            Case DrawModes.Smith
                'Not handled in this method
                'Do Nothing
            Case DrawModes.Real
                'Not handled in this method
                'Do Nothing
            Case DrawModes.Imaginary
                'Not handled in this method
                'Do Nothing
            Case DrawModes.RealImp
                'Not handled in this method
                'Do Nothing
            Case DrawModes.ImaginaryImp
                'Not handled in this method
                'Do Nothing
            Case DrawModes.InvSmith
                'Not handled in this method
                'Do Nothing
            Case Else ' What do we do for others like DriveLevel???
                ' Any mode not listed takes the channel ch limits from VNAGraphTop and
                ' VNAGraphBottom.
                gBox.DefMaxY = raptorAdapter.VNAGraphTop(ch)
                gBox.DefMinY = raptorAdapter.VNAGraphBottom(ch)
        End Select

        RLMagTop = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , "")))
        RLMagBot = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , "")))

        ' As above, two zero limits switch to autoscale and skip the step calculation and the copy
        ' into the live range.
        If gBox.DefMaxY = 0 And gBox.DefMinY = 0 Then
            bAutoScale = True
            Exit Sub
        Else
            gBox.DefStepY = Abs(gBox.DefMaxY - gBox.DefMinY) / 10
        End If

        If SetFromDefault = True Then
            bAutoScale = False
            gBox.MinY = gBox.DefMinY
            gBox.MaxY = gBox.DefMaxY
            gBox.MinX = gBox.DefMinX
            gBox.MaxX = gBox.DefMaxX
            gBox.StepY = gBox.DefStepY
        End If
#End If
    End Sub

    ' determine default scale
    Private Sub GetDefaultScaleFromFile(ByRef gBox As GraphBox, Optional ByVal SetFromDefault As Boolean = True)

        ' Get Frequency / Distance ends from file
        If AppVersion >= 5 Then
            If gBox.GraphType = DrawModes.DistRL Or gBox.GraphType = DrawModes.DistSWR Then
                gBox.DefMinX = MyData.Distance(0)
                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
            Else
                gBox.DefMinX = MyData.Freq(0)
                gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
            End If
        Else
            gBox.DefMinX = MyData.Freq(0)
            gBox.DefMaxX = MyData.Freq(UBound(MyData.Freq))
        End If

        ' This routine sits outside the CONFIG guard and works in every build. Every Y limit is
        ' parsed from TraceData keys, with no adapter call.
        Select Case gBox.GraphType
            Case DrawModes.Smith
                ' Smith, Real, Imaginary and ReturnLoss all share the RL_MAG keys.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.Real
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.Imaginary
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.ReturnLoss
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.milliRho ' RLMagTop and RLMagBot are milli-rho
                gBox.DefMaxY = 1000
                gBox.DefMinY = 0
            Case DrawModes.VSWR
                ' The VSWR limits are divided by 1000, so "1500" gives 1.5.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SWR_MAG_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "SWR_MAG_BOTTOM", , , "")) / 1000
            Case DrawModes.CableLoss
                ' The cable loss limits are used as parsed.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "CL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "CL_MAG_BOTTOM", , , ""))
            Case DrawModes.Phase
                ' The S11 phase limits are divided by 1000.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "S11_PHASE_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "S11_PHASE_BOTTOM", , , "")) / 1000
            Case DrawModes.Rho
                ' Same SWR to rho conversion: the limit is divided by 1000, then (SWR-1)/(SWR+1).
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SWR_MAG_TOP", , , "")) / 1000
                gBox.DefMaxY = (gBox.DefMaxY - 1) / (gBox.DefMaxY + 1)

                gBox.DefMinY = rVal(ExtractParameter(TraceData, "SWR_MAG_BOTTOM", , , "")) / 1000
                gBox.DefMinY = (gBox.DefMinY - 1) / (gBox.DefMinY + 1)
            Case DrawModes.GroupDelay
                ' "- -" falls back to 10 for the top, and other text goes through Val and is
                ' divided by 1000.
                Dim tmpStr As String = ExtractParameter(TraceData, "GD_S11_MAG_TOP", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMaxY = 10
                Else
                    gBox.DefMaxY = Val(tmpStr) / 1000
                End If

                tmpStr = ExtractParameter(TraceData, "GD_S11_MAG_BOTTOM", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMinY = -10
                Else
                    gBox.DefMinY = Val(tmpStr) / 1000
                End If
            Case DrawModes.Time
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
            Case DrawModes.DistRL
                ' The distance cases also overwrite the live X range with the Distance endpoints,
                ' whatever SetFromDefault is.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_DIST_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_DIST_BOTTOM", , , ""))

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.DistSWR
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SWR_DIST_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "SWR_DIST_BOTTOM", , , "")) / 1000

                gBox.DefMaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.DefMinX = MyData.Distance(0)

                gBox.MaxX = MyData.Distance(UBound(MyData.Distance))
                gBox.MinX = MyData.Distance(0)
            Case DrawModes.TwoPortGain  ' - 2 port gain
                ' DPlatform switches the gain keys from IG_MAG to SCALE.
                If MyData.DPlatform = True Then
                    gBox.DefMaxY = rVal(ExtractParameter(TraceData, "SCALE_TOP", , , ""))
                    gBox.DefMinY = rVal(ExtractParameter(TraceData, "SCALE_BOTTOM", , , ""))
                Else
                    gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_MAG_TOP", , , ""))
                    gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_MAG_BOTTOM", , , ""))
                End If
            Case DrawModes.TwoPortPhase  ' - 2 port phase
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_PHASE_TOP", , , "")) / 1000
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_PHASE_BOTTOM", , , "")) / 1000
            Case DrawModes.TwoPortRho  ' - 2 port rho
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "IG_MAG_TOP", , , ""))
                ' The gain in dB becomes a linear ratio, so -6 dB gives about 0.501.
                gBox.DefMaxY = 10 ^ (gBox.DefMaxY / 20)

                gBox.DefMinY = rVal(ExtractParameter(TraceData, "IG_MAG_BOTTOM", , , ""))
                gBox.DefMinY = 10 ^ (gBox.DefMinY / 20)
            Case DrawModes.TwoPortGroupDelay  ' - 2 port Group Delay
                Dim tmpStr As String = ExtractParameter(TraceData, "GD_S21_MAG_TOP", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMaxY = 10
                Else
                    gBox.DefMaxY = Val(tmpStr) / 1000
                End If

                tmpStr = ExtractParameter(TraceData, "GD_S21_MAG_BOTTOM", , , "")
                If tmpStr = "- -" Then
                    gBox.DefMinY = -10
                Else
                    gBox.DefMinY = Val(tmpStr) / 1000
                End If
            Case Else ' What do we do for others like DriveLevel???
                ' Modes not listed fall back to the RL_MAG keys.
                gBox.DefMaxY = rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , ""))
                gBox.DefMinY = rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , ""))
        End Select

        ' RLMagTop and RLMagBot are always reloaded, even when autoscale is chosen just below.
        RLMagTop = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_TOP", , , "")))
        RLMagBot = CSng(rVal(ExtractParameter(TraceData, "RL_MAG_BOTTOM", , , "")))

        ' Both limits zero means no stored scale, so autoscale is turned on and the routine
        ' returns early.
        If gBox.DefMaxY = 0 And gBox.DefMinY = 0 Then
            bAutoScale = True
            Exit Sub
        Else
            gBox.DefStepY = Abs(gBox.DefMaxY - gBox.DefMinY) / 10
        End If

        ' With the Optional default of True, the live X range, Y range and step are replaced by
        ' the defaults.
        If SetFromDefault = True Then
            bAutoScale = False
            gBox.MinY = gBox.DefMinY
            gBox.MaxY = gBox.DefMaxY
            gBox.MinX = gBox.DefMinX
            gBox.MaxX = gBox.DefMaxX
            gBox.StepY = gBox.DefStepY
        End If

    End Sub

    ' retrieve image
    Public Function GetPicture() As Image
        ' Returns the control's bitmap holding whatever was last rendered into it.
        Return ctlBitmap
    End Function

    Public Sub Preview2File(ByVal Filename As String, ByVal JPEGFile As String)
        ' GetPreview overwrites CurrentFile, so the previous value is kept here to restore
        ' afterward.
        Dim sPrevFile As String = CurrentFile
        Dim previewImage As Image = GetPreview(Filename)

        ' The file is written only when the load succeeded. The bitmap saved is the same ctlBitmap
        ' that GetPreview returned, including any warning text drawn on it.
        If previewImage IsNot Nothing Then ctlBitmap.Save(JPEGFile)

        ' Restoring CurrentFile before the reload lets the on-screen graph return to the file
        ' shown before the preview.
        CurrentFile = sPrevFile

        ' Reload the current file if there is one
        If CurrentFile > "" Then LoadFromFile(CurrentFile)
    End Sub

    ' render imagee
    Public Function GetPreview(ByVal Filename As String) As Image
        ' This must be set before CurrentFile and LoadFromFile so the load draws into ctlBitmap.
        ' Both branches below put it back afterward.
        iPreviewMode = drPrevType.drRealTime ' forces the load/refresh to go to a bitmap

        ' CurrentFile is left pointing at the previewed file. Only Preview2File restores the
        ' earlier one.
        CurrentFile = Filename

        If LoadFromFile(Filename) = True Then
            ' A checksum failure takes precedence, so at most one red warning is drawn at (40, 40)
            ' over the rendered graph. The font and brush are disposed right after drawing.
            If CheckSumFailed = True Then
                Dim sFont As New Font("Arial", 12, FontStyle.Bold)
                Dim sBrush As New SolidBrush(Color.Red)
                ctlGraphics.DrawString("Checksum Failure", sFont, sBrush, 40, 40)
                sFont.Dispose()
                sBrush.Dispose()
            ElseIf UnsupportedMeasurement = True Then
                Dim sFont As New Font("Arial", 12, FontStyle.Bold)
                Dim sBrush As New SolidBrush(Color.Red)
                ctlGraphics.DrawString("Unsupported Measurement", sFont, sBrush, 40, 40)
                sFont.Dispose()
                sBrush.Dispose()
            End If

            ' The return value is the control's own bitmap, so later renders draw into the image
            ' the caller holds.
            GetPreview = Me.ctlBitmap

            ' This is set back to 0 on both load paths.
            iPreviewMode = drPrevType.drPreview ' Reset the preview mode for normal on screen loads
        Else
            ' Nothing signals a failed load, and Preview2File checks for it before saving.
            GetPreview = Nothing
            iPreviewMode = drPrevType.drPreview ' Reset the preview mode for normal on screen loads
        End If

    End Function

    ''' <summary>
    ''' Print graph with prompt for settings
    ''' </summary>
    Public Sub PrintGraph(ByVal PrintMeasureInfo As Boolean, ByVal PrintDeviceInfo As Boolean, _
                          ByVal DefaultToLandscape As Boolean, ByVal ColorPrint As Boolean)

        Dim MyPSD As New PageSetupDialog ' Open the Page Setup Dialog

        ' Orientation is set on the document before the dialog opens, so the dialog starts with
        ' that default.
        MyDoc.DefaultPageSettings.Landscape = DefaultToLandscape

        MyPSD.Document = MyDoc
        ' The print flags are stored and printing runs only when the user confirms. Cancelling
        ' leaves the earlier flags as they were.
        If MyPSD.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            bPrintMeasureInfo = PrintMeasureInfo
            bPrintDeviceInfo = PrintDeviceInfo
            bDefaultToLandscape = DefaultToLandscape

            ' The color choice is applied after the dialog closes, both on the page settings and
            ' in bColorPrint.
            MyDoc.DefaultPageSettings.Color = ColorPrint
            bColorPrint = ColorPrint

            ' All flags are assigned before Print is called, so anything read while printing sees
            ' the values passed to this call.
            MyDoc.Print() ' Print the function
        End If

    End Sub

End Class
