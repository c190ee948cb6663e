' Reads and rewrites NAME=value settings in a trace text whose lines end in CR and whose sections
' start with "#". It turns those settings into default axis ranges for the graph, and writes the
' drawn graph to a JPEG or the current markers to an XML preset. ExtractParameterTrace2 works on a
' string it is given, while InsertParameter and ReplaceSection edit the shared TraceData field in
' place. The GetDefaultScaleFromFile family fills DefMinX, DefMaxX, DefMinY, DefMaxY and DefStepY
' from those settings and the MyX arrays, and copies them to the live MinX, MaxX, MinY, MaxY and
' StepY only when SetFromDefault is True. SavePicture relies on SetUpControl to redraw ctlBitmap
' in report layout before copying it, and calls it again afterwards to redraw the screen view.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports Preset

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

#Region "Trace File info Functions"
    ''' <summary>
    ''' Returns the value of sPName from Trace2Data, or "- -" when the name is absent or anything
    ''' throws. A numeric value is multiplied by Multiplier and shown with Resolution decimals when
    ''' Resolution is 0 to 14, and in the general format otherwise. Units is appended after a space
    ''' and the result trimmed, so a name whose line has no CR after it yields just Units.
    ''' </summary>
    Public Function ExtractParameterTrace2(ByVal Trace2Data As String, ByVal sPName As String, Optional ByVal Resolution As Integer = -1, Optional ByVal Multiplier As Double = 1, Optional ByVal Units As String = "") As String
        Dim MyParam As String
        Dim MyValue As String
        Dim InstrPos As Integer
        Dim EndPos As Long
        Dim sData As String
        Dim myResolution As Double
        Dim myPresentation As String
        Try
            sData = Trace2Data
            MyValue = ""
            MyParam = sPName
            ' The match ignores case. Example: looking for SCALE in "TG_SCALE=5" & vbCr &
            ' "SCALE=10" & vbCr first hits inside TG_SCALE. The preceding "_" does not sort below
            ' a space, so the loop moves on to the second hit, which follows a CR and is accepted.
            InstrPos = InStr(1, sData, MyParam & "=", CompareMethod.Text)
            While InstrPos > 0
                If InstrPos = 1 OrElse Mid(sData, InstrPos - 1, 1) < " " Then Exit While
                InstrPos = InStr(InstrPos + 1, sData, MyParam & "=", CompareMethod.Text)

            End While
            If InstrPos > 0 Then
                ' Moves to the character after the first "=" past the match start, and EndPos is
                ' the next CR; the value is the text between them.
                InstrPos = InStr(InstrPos + 1, sData, "=", CompareMethod.Text) + 1
                EndPos = InStr(InstrPos, sData, vbCr)
                If EndPos > InstrPos Then
                    myValue = Mid(sData, InstrPos, EndPos - InstrPos)
                    If IsNumeric(myValue) Then
                        myResolution = Multiplier * Val(myValue)
                        myPresentation = Format(myResolution, "")
                        ' Example: 1.5 with Resolution 2 uses the pattern "#0.00" (Resolution + 3
                        ' characters) and gives "1.50"; with Units "dB" the result is "1.50 dB".
                        If Resolution >= 0 And Resolution < 15 Then
                            myPresentation = Format(myResolution, Strings.Left("#0.000000000000000", Resolution + 3))
                            ' With nine decimals the fraction is split into groups of three by two
                            ' inserted spaces: "1.500000000" becomes "1.500 000000" and then
                            ' "1.500 000 000".
                            If Resolution = 9 Then
                                myPresentation = Strings.Left(myPresentation, Len(myPresentation) - 6) + " " + Strings.Right(myPresentation, 6)
                                myPresentation = Strings.Left(myPresentation, Len(myPresentation) - 3) + " " + Strings.Right(myPresentation, 3)
                            End If
                        End If
                        myValue = myPresentation
                    End If
                End If
                ExtractParameterTrace2 = Trim$(myValue + " " + Units)

            Else : ExtractParameterTrace2 = "- -"
            End If
            Exit Function
        Catch
            ' Any failure, such as Format or Val throwing, is reported the same way as a missing
            ' name.
            ExtractParameterTrace2 = "- -"
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Writes sValue into the shared TraceData after the "=" of sPName, keeping the line's CR and
    ''' everything after it. The result is True when the name was found. When isFrequencyChanged is
    ''' set, the search repeats from the Trace B and Trace C setup headers, so the same setting in
    ''' those sections is also rewritten.
    ''' </summary>
    Public Function InsertParameter(ByVal sPName As String, ByVal sValue As String, Optional ByVal AppendIfMissing As Boolean = False) As Boolean
        Dim StartPos As Integer
        Dim EndPos As Long
        Dim bIsFreqChanged As Boolean = False
        Dim iLoopCount As Integer = 0
        Dim searchStartPosition As Integer = 1

        Do
            ' Case-insensitive search from searchStartPosition. The same line-start test as in
            ' ExtractParameterTrace2 then rejects hits inside longer names.
            StartPos = InStr(searchStartPosition, TraceData, sPName & "=", CompareMethod.Text)
            ' In trigger mode, a name starting with MKR_SPA_FREQM restarts the search just past
            ' the first hit when there is one, so a later occurrence is the one edited.
            If isTrigger And sPName.StartsWith("MKR_SPA_FREQM") Then
                StartPos = InStr(StartPos + 1, TraceData, sPName & "=", CompareMethod.Text)
            End If

            While StartPos > 0
                If StartPos = 1 OrElse Mid(TraceData, StartPos - 1, 1) < " " Then
                    Exit While
                End If
                StartPos = InStr(StartPos + 1, TraceData, sPName & "=", CompareMethod.Text)

            End While
            If StartPos > 0 Then
                StartPos = InStr(StartPos + 1, TraceData, "=", CompareMethod.Text)
                EndPos = InStr(StartPos, TraceData, vbCr)
                If EndPos > StartPos Then
                    ' Example: "SCALE=10" & vbCr with sValue "5". Left keeps "SCALE=" through the
                    ' "=", and Mid keeps from the CR, giving "SCALE=5" & vbCr. If no CR follows,
                    ' nothing changes, yet the result is still True.
                    TraceData = Strings.Left(TraceData, StartPos) & sValue & Mid(TraceData, EndPos)
                End If
                InsertParameter = True
            ElseIf AppendIfMissing Then
                ' Appends a new line at the very end of TraceData, outside any particular section.
                TraceData = TraceData & sPName & "=" & sValue & vbCrLf
            Else
                InsertParameter = False
            End If

            ' Code to insert the Frequency change in Trace B
            If isFrequencyChanged Then
                ' Each pass is counted. The first pass, when a Trace B header exists, moves the
                ' next search to it. A later pass, or a first one without B, moves it to the Trace
                ' C header. The third pass ends the loop, so there are at most three passes, and
                ' without either header the loop stops after one.
                bIsFreqChanged = True
                iLoopCount += 1
                If iLoopCount = 3 Then
                    bIsFreqChanged = False
                ElseIf iLoopCount = 1 And TraceData.ToUpper().Contains("# BEGIN TRACE B SETUP") Then
                    ' IndexOf gives a zero-based offset that is used as InStr's one-based start,
                    ' so the next search begins just before the header. The header test uses
                    ' ToUpper, so it ignores case.
                    searchStartPosition = TraceData.ToUpper().IndexOf("# BEGIN TRACE B SETUP")
                ElseIf TraceData.ToUpper().Contains("# BEGIN TRACE C SETUP") Then
                    searchStartPosition = TraceData.ToUpper().IndexOf("# BEGIN TRACE C SETUP")
                Else
                    bIsFreqChanged = False
                End If
            End If
        Loop While bIsFreqChanged = True 'Frequency Changed
    End Function


    ''' <summary>
    ''' Replaces the section starting at sSectionName in TraceData with sSectionText, or appends it
    ''' when no such header exists. The section runs up to the next "#" after its first character,
    ''' so the following section and everything after it are kept.
    ''' </summary>
    Public Sub ReplaceSection(ByVal sSectionName As String, ByVal sSectionText As String)
        Dim LTrace As String
        Dim RTrace As String
        Dim iPos As Integer
        RTrace = ""
        ' Add header to sSectionText if it is not present
        If sSectionText.IndexOf(sSectionName) = -1 Then
            sSectionText = sSectionName & vbCrLf & sSectionText
        End If
        ' This header search ignores case, while the IndexOf check above is case-sensitive.
        iPos = InStr(1, TraceData, sSectionName, CompareMethod.Text)
        If (iPos > 0) Then
            LTrace = Strings.Left(TraceData, iPos - 1)
            ' Example: TraceData "#A" & vbCrLf & "x=1" & vbCrLf & "#B..." with section "#A" and
            ' text "#A" & vbCrLf & "x=3" becomes "#A" & vbCrLf & "x=3" & vbCrLf & "#B...". When no
            ' later "#" exists, RTrace stays empty and everything from the header to the end is
            ' replaced.
            iPos = InStr(iPos + 1, TraceData, "#", CompareMethod.Text)
            If iPos > 1 Then
                RTrace = Mid(TraceData, iPos)
            End If
            TraceData = LTrace & sSectionText & vbCrLf & RTrace
        Else
            TraceData &= vbCrLf & sSectionText
        End If
    End Sub


    ''' <summary>
    ''' Computes default axis limits from the trace settings and the loaded X arrays. The Y top
    ''' comes from a reference level less RefLevelOffset, clamped between the ConvertUnits values of
    ''' 130 and -250, and the bottom lies ten DefStepY divisions below it. The X range spans the
    ''' first and last points of MyX and of each MyX1 to MyX5 that exists, so each array is taken to
    ''' be ascending, and MyX must hold at least one point.
    ''' </summary>
    Private Sub GetDefaultScaleFromFile(Optional ByVal SetFromDefault As Boolean = True)

        Dim v As Double

        ' Tracking-generator branch: the TG_ settings, including their own offset, are used
        ' instead of the spectrum ones.
        If ActiveMeasurement = 10 Or (isTrackingGeneratorMeasurement And isNormalizedTrackingGeneratorMeasurement) Then

            RefLevelOffset = CSng(rVal(ExtractParameter("TG_REF_LEVEL_OFFSET", -1, 1, "")))
            DefMaxY = ConvertUnits(rVal(ExtractParameter("TG_REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            DefStepY = rVal(ExtractParameter("TG_SCALE", -1, 1, ""))

            ' When position, amplitude and scale are all present (none is "- -"), the top is set
            ' so that the reference amplitude sits TG_REF_POS divisions above the bottom. Example:
            ' position 8, scale 10 and amplitude 0 give a top of 20 and a bottom of -80. The
            ' shared code below recomputes the bottom as 20 - 10 × 10, which is the same -80.
            If ExtractParameter("TG_REF_POS", -1, 1, "") <> "- -" And ExtractParameter("TG_REF_AMPL", -1, 1, "") <> "- -" And ExtractParameter("TG_SCALE", -1, 1, "") <> "- -" Then
                DefMaxY = (10 - rVal(ExtractParameter("TG_REF_POS", -1, 1, ""))) * rVal(ExtractParameter("TG_SCALE", -1, 1, "")) + rVal(ExtractParameter("TG_REF_AMPL", -1, 1, ""))
                DefMinY = rVal(ExtractParameter("TG_REF_AMPL", -1, 1, "")) - rVal(ExtractParameter("TG_REF_POS", -1, 1, "")) * rVal(ExtractParameter("TG_SCALE", -1, 1, ""))
            End If


        Else

            ' This branch passes 377 as the third argument of ConvertUnits instead of 50. It does
            ' its own clamping, X range and apply before Exit Sub, so the shared code below never
            ' runs for it.
            If rVal(ExtractParameter("ACTIVE_MEASUREMENT", -1, 1, "")) = 1 Then
                v = 377
                RefLevelOffset = CSng(GetRefLevelOffsetdB(0))
                ' On platform "D" the reference level is used without subtracting RefLevelOffset.
                If ExtractParameter("PLATFORM", -1, 1, "") <> "D" Then
                    DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, v)
                Else
                    DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")), iUnits, v)
                End If
                ' For V, W, A and dBs_per_Hz the step is a tenth of the top, so the ten divisions
                ' run from the top down to 0. For other units SCALE is used, and any value below 1
                ' becomes 10. Example: a top of -20 with a step of 10 gives a bottom of -120.
                If iUnits <> AmplitudeUnits.V And iUnits <> AmplitudeUnits.W And iUnits <> NoiseUnits.dBs_per_Hz And iUnits <> AmplitudeUnits.A Then
                    DefStepY = rVal(ExtractParameter("SCALE", -1, 1, ""))
                    If DefStepY < 1 Then DefStepY = 10
                Else
                    DefStepY = DefMaxY / 10
                End If
                If DefMaxY > ConvertUnits(130, iUnits, v) Then DefMaxY = ConvertUnits(130, iUnits, v)
                If DefMaxY < ConvertUnits(-250, iUnits, v) Then DefMaxY = ConvertUnits(-250, iUnits, v)
                DefMinY = DefMaxY - 10 * DefStepY

                DefMinX = MyX(0)
                If Not MyX1 Is Nothing Then
                    If MyX1(0) < DefMinX Then DefMinX = MyX1(0)
                End If
                If Not MyX2 Is Nothing Then
                    If MyX2(0) < DefMinX Then DefMinX = MyX2(0)
                End If
                If Not MyX3 Is Nothing Then
                    If MyX3(0) < DefMinX Then DefMinX = MyX3(0)
                End If
                If Not MyX4 Is Nothing Then
                    If MyX4(0) < DefMinX Then DefMinX = MyX4(0)
                End If
                If Not MyX5 Is Nothing Then
                    If MyX5(0) < DefMinX Then DefMinX = MyX5(0)
                End If

                DefMaxX = MyX(UBound(MyX))
                If Not MyX1 Is Nothing Then
                    If MyX1(UBound(MyX1)) > DefMaxX Then DefMaxX = MyX1(UBound(MyX1))
                End If
                If Not MyX2 Is Nothing Then
                    If MyX2(UBound(MyX2)) > DefMaxX Then DefMaxX = MyX2(UBound(MyX2))
                End If
                If Not MyX3 Is Nothing Then
                    If MyX3(UBound(MyX3)) > DefMaxX Then DefMaxX = MyX3(UBound(MyX3))
                End If
                If Not MyX4 Is Nothing Then
                    If MyX4(UBound(MyX4)) > DefMaxX Then DefMaxX = MyX4(UBound(MyX4))
                End If
                If Not MyX5 Is Nothing Then
                    If MyX5(UBound(MyX5)) > DefMaxX Then DefMaxX = MyX5(UBound(MyX5))
                End If
                If SetFromDefault Then
                    mAutoScale = False
                    MinY = DefMinY
                    MaxY = DefMaxY
                    MinX = DefMinX
                    MaxX = DefMaxX
                    StepY = DefStepY
                End If
                Exit Sub

            Else
                ' Other measurements take the reference level from the model's
                ' DisplayReferenceLevel spectrum setting rather than from the trace text, then
                ' continue to the shared code below.
                RefLevelOffset = CSng(GetRefLevelOffsetdB(0))
                If ExtractParameter("PLATFORM", -1, 1, "") <> "D" Then
                    DefMaxY = ConvertUnits(rVal(Me.ixremexModel.GetSpectrumSetting("DisplayReferenceLevel").value) - RefLevelOffset, iUnits, 50)
                Else
                    DefMaxY = ConvertUnits(rVal(Me.ixremexModel.GetSpectrumSetting("DisplayReferenceLevel").value), iUnits, 50)
                End If


                If iUnits <> AmplitudeUnits.V And iUnits <> AmplitudeUnits.W And iUnits <> NoiseUnits.dBs_per_Hz And iUnits <> AmplitudeUnits.A Then
                    DefStepY = rVal(ExtractParameter("SCALE", -1, 1, ""))
                    If DefStepY < 1 Then DefStepY = 10
                Else
                    DefStepY = DefMaxY / 10
                End If


            End If

        End If


        ' Shared by the tracking-generator branch and the model-driven branch; both use 50 as the
        ' ConvertUnits argument.
        If DefMaxY > ConvertUnits(130, iUnits, 50) Then DefMaxY = ConvertUnits(130, iUnits, 50)
        If DefMaxY < ConvertUnits(-250, iUnits, 50) Then DefMaxY = ConvertUnits(-250, iUnits, 50)
        DefMinY = DefMaxY - 10 * DefStepY

        DefMinX = MyX(0)

        If Not MyX1 Is Nothing Then
            If MyX1(0) < DefMinX Then DefMinX = MyX1(0)
        End If
        If Not MyX2 Is Nothing Then
            If MyX2(0) < DefMinX Then DefMinX = MyX2(0)
        End If
        If Not MyX3 Is Nothing Then
            If MyX3(0) < DefMinX Then DefMinX = MyX3(0)
        End If
        If Not MyX4 Is Nothing Then
            If MyX4(0) < DefMinX Then DefMinX = MyX4(0)
        End If
        If Not MyX5 Is Nothing Then
            If MyX5(0) < DefMinX Then DefMinX = MyX5(0)
        End If

        DefMaxX = MyX(UBound(MyX))

        If Not MyX1 Is Nothing Then
            If MyX1(UBound(MyX1)) > DefMaxX Then DefMaxX = MyX1(UBound(MyX1))
        End If
        If Not MyX2 Is Nothing Then
            If MyX2(UBound(MyX2)) > DefMaxX Then DefMaxX = MyX2(UBound(MyX2))
        End If
        If Not MyX3 Is Nothing Then
            If MyX3(UBound(MyX3)) > DefMaxX Then DefMaxX = MyX3(UBound(MyX3))
        End If
        If Not MyX4 Is Nothing Then
            If MyX4(UBound(MyX4)) > DefMaxX Then DefMaxX = MyX4(UBound(MyX4))
        End If
        If Not MyX5 Is Nothing Then
            If MyX5(UBound(MyX5)) > DefMaxX Then DefMaxX = MyX5(UBound(MyX5))
        End If


        ' With SetFromDefault False, only the Def fields change, and the current view and
        ' autoscale are left untouched.
        If SetFromDefault Then
            mAutoScale = False
            MinY = DefMinY
            MaxY = DefMaxY
            MinX = DefMinX
            MaxX = DefMaxX
            StepY = DefStepY
        End If
    End Sub


    ''' <summary>
    ''' Same calculation as GetDefaultScaleFromFile, but without the normalized tracking,
    ''' ACTIVE_MEASUREMENT or linear-unit cases. SCALE is used as read, and the X range comes only
    ''' from MyX1, which must not be Nothing.
    ''' </summary>
    Private Sub GetDefaultScaleFromFile1(Optional ByVal SetFromDefault As Boolean = True)

        If ActiveMeasurement = 10 Then

            RefLevelOffset = CSng(rVal(ExtractParameter("TG_REF_LEVEL_OFFSET", -1, 1, "")))
            DefMaxY = ConvertUnits(rVal(ExtractParameter("TG_REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            DefStepY = rVal(ExtractParameter("TG_SCALE", -1, 1, ""))

        Else
            RefLevelOffset = CSng(GetRefLevelOffsetdB(0))

            If ExtractParameter("PLATFORM", -1, 1, "") <> "D" Then
                DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            Else
                DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")), iUnits, 50)
            End If


            DefStepY = rVal(ExtractParameter("SCALE", -1, 1, ""))
        End If


        If DefMaxY > ConvertUnits(130, iUnits, 50) Then DefMaxY = ConvertUnits(130, iUnits, 50)
        If DefMaxY < ConvertUnits(-250, iUnits, 50) Then DefMaxY = ConvertUnits(-250, iUnits, 50)
        DefMinY = DefMaxY - 10 * DefStepY
        DefMinX = MyX1(0)
        DefMaxX = MyX1(UBound(MyX1))

        If SetFromDefault Then
            mAutoScale = False
            MinY = DefMinY
            MaxY = DefMaxY
            MinX = DefMinX
            MaxX = DefMaxX
            StepY = DefStepY
        End If
    End Sub

    ''' <summary>
    ''' Same as GetDefaultScaleFromFile1, except that the X range is taken from MyX2 alone.
    ''' </summary>
    Private Sub GetDefaultScaleFromFile2(Optional ByVal SetFromDefault As Boolean = True)

        If ActiveMeasurement = 10 Then

            RefLevelOffset = CSng(rVal(ExtractParameter("TG_REF_LEVEL_OFFSET", -1, 1, "")))
            DefMaxY = ConvertUnits(rVal(ExtractParameter("TG_REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            DefStepY = rVal(ExtractParameter("TG_SCALE", -1, 1, ""))

        Else
            RefLevelOffset = CSng(GetRefLevelOffsetdB(0))
            If ExtractParameter("PLATFORM", -1, 1, "") <> "D" Then
                DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            Else
                DefMaxY = ConvertUnits(rVal(ExtractParameter("REFERENCE_LEVEL", -1, 1, "")), iUnits, 50)
            End If


            DefStepY = rVal(ExtractParameter("SCALE", -1, 1, ""))
        End If
        If DefMaxY > ConvertUnits(130, iUnits, 50) Then DefMaxY = ConvertUnits(130, iUnits, 50)
        If DefMaxY < ConvertUnits(-250, iUnits, 50) Then DefMaxY = ConvertUnits(-250, iUnits, 50)
        DefMinY = DefMaxY - 10 * DefStepY
        DefMinX = MyX2(0)
        DefMaxX = MyX2(UBound(MyX2))

        If SetFromDefault Then
            mAutoScale = False
            MinY = DefMinY
            MaxY = DefMaxY
            MinX = DefMinX
            MaxX = DefMaxX
            StepY = DefStepY
        End If
    End Sub
    ''' <summary>
    ''' Outside measurement 10 the settings are ignored: the top is ConvertUnits of 10 with no
    ''' offset, and the step is fixed at 10. The bottom is therefore 100 below the clamped top, and
    ''' X comes from MyX alone.
    ''' </summary>
    Private Sub GetDefaultScaleFromFilelimit(Optional ByVal SetFromDefault As Boolean = True)

        If ActiveMeasurement = 10 Then

            RefLevelOffset = CSng(rVal(ExtractParameter("TG_REF_LEVEL_OFFSET", -1, 1, "")))
            DefMaxY = ConvertUnits(rVal(ExtractParameter("TG_REFERENCE_LEVEL", -1, 1, "")) - RefLevelOffset, iUnits, 50)
            DefStepY = rVal(ExtractParameter("TG_SCALE", -1, 1, ""))

        Else
            RefLevelOffset = 0F

            DefMaxY = ConvertUnits(10 - RefLevelOffset, iUnits, 50)


            DefStepY = 10
        End If

        If DefMaxY > ConvertUnits(130, iUnits, 50) Then DefMaxY = ConvertUnits(130, iUnits, 50)
        If DefMaxY < ConvertUnits(-250, iUnits, 50) Then DefMaxY = ConvertUnits(-250, iUnits, 50)
        DefMinY = DefMaxY - 10 * DefStepY
        DefMinX = MyX(0)
        DefMaxX = MyX(UBound(MyX))

        If SetFromDefault Then
            mAutoScale = False
            MinY = DefMinY
            MaxY = DefMaxY
            MinX = DefMinX
            MaxX = DefMaxX
            StepY = DefStepY
        End If
    End Sub

#End Region

#Region "Graph Export Functions"

    ''' <summary>
    ''' Renders the graph in report layout and can add a panel of measurement and device parameters
    ''' underneath. It can also invert every colour, then saves the result as a JPEG at quality
    ''' iQuality. The screen view is redrawn at the end whether or not saving succeeded.
    ''' </summary>
    Public Sub SavePicture(ByVal Filename As String, ByVal AddSummary As Boolean, ByVal AddDevice As Boolean, ByVal Invert As Boolean, ByVal iQuality As Integer, Optional ByVal StandardSize As Boolean = False)

        Dim Bitmap1 As Bitmap
        Dim OriginalHeight As Integer
        Dim iTLen As Integer
        Dim Plot As Graphics
        Dim MySummary As String
        Dim Fgc As Brush
        Dim Ftc As Font
        Dim Rect As MyBox
        Dim strArr() As String
        Dim memoryImageHeight As Integer
        Dim parameter As String
        Dim test As String
        Dim memoryImage As Bitmap

        ' StandardSize first runs a layout pass at 640 by 460 in export mode, and the report pass
        ' at 640 by 600 always follows. iPreviewMode is put back to 0 after each pass, so later
        ' redraws use the normal mode.
        If StandardSize Then
            iPreviewMode = 3 ' Draw for Export
            MyTarget.Left = 0
            MyTarget.Top = 0
            MyTarget.Width = 640
            MyTarget.Height = 460
            Call SetUpControl()
            iPreviewMode = 0
        End If
        MyTarget.Left = 0
        MyTarget.Top = 0
        MyTarget.Width = 640
        MyTarget.Height = 600
        iPreviewMode = 4  ' Draw for Report
        Call SetUpControl()
        iPreviewMode = 0
        ' Adds the report form of the marker table to the freshly drawn ctlBitmap before it is
        ' copied.
        If ShowMarkerTable Then DrawReportMarkerTable()

        OriginalHeight = ctlBitmap.Height
        If AddSummary Or AddDevice Then
            MySummary = "Measurement Parameters"
            If AddSummary Then MySummary = MySummary & vbCrLf & TraceInfo()
            If AddDevice Then MySummary = MySummary & vbCrLf & DeviceInfo()
            ' Collapses each double line break into one, so empty lines between the parts are
            ' dropped.
            MySummary = Replace(MySummary, vbCrLf & vbCrLf, vbCrLf)

            ' With Invert the panel is filled black, and the whole-image inversion below turns it
            ' white, so the panel ends up white either way.
            If Invert = False Then
                InvertedColor = Color.White
                TableColor = Color.Black
            Else
                InvertedColor = Color.Black
                TableColor = Color.White
            End If

            Fgc = New SolidBrush(InvertedColor)
            Ftc = New Font("Arial", GetFontScale(), FontStyle.Regular)

            Dim iBWidth As Integer = ctlBitmap.Width
            ' Code to handle large AdditionData
            strArr = Split(MySummary, vbCrLf)
            ' Panel height is Int(UBound / 2 + 1.5) rows of text height, plus 6. Example: five
            ' lines give UBound 4 and Int(3.5) = 3 rows, so the height is 3 × text height + 6
            ' pixels.
            iTLen = ((Int(UBound(strArr) / 2 + 1.5)) * (ctlGraphics.MeasureString("Hy", Ftc).Height)) + 6

            ' A scratch bitmap and Graphics, both disposed by Using, measure the text height as an
            ' Integer for the wrap allowance below.
            Using measureBitmap As New Bitmap(ctlBitmap.Width, ctlBitmap.Height + iTLen), measureGraphics As Graphics = System.Drawing.Graphics.FromImage(measureBitmap)
                memoryImageHeight = measureGraphics.MeasureString("Hy", Ftc).Height
            End Using

            ' Each value (the text between the first and second "=") that is longer than 22
            ' characters adds height × length / 22 + 15 pixels. Example: a 44-character value with
            ' height 14 adds 14 × 2 + 15 = 43.
            For Each parameter In strArr
                If (parameter.Split("=").Length) > 1 Then
                    test = parameter.Split("=")(1)
                    If test.Length > 22 Then
                        iTLen = iTLen + ((memoryImageHeight * test.Length / 22) + 15)
                    End If
                End If
            Next

            memoryImage = New Bitmap(ctlBitmap.Width, _
                                    ctlBitmap.Height + iTLen)

            Plot = System.Drawing.Graphics.FromImage(memoryImage)
            ' The summary rectangle starts 3 pixels below the plot and is inset 3 pixels on each
            ' side. The fill covers the full width below the plot before BMPTable draws the text.
            Rect.Top = OriginalHeight + 3
            Rect.Left = 3
            Rect.Width = iBWidth - 6
            Rect.Height = iTLen
            Plot.DrawImage(ctlBitmap, 0, 0)
            Plot.FillRectangle(Fgc, 0, OriginalHeight, iBWidth, iTLen)
            BMPTable(Plot, Ftc, Rect, MySummary)
            Ftc.Dispose()
            Fgc.Dispose()
            Plot.Dispose()
        Else
            memoryImage = New Bitmap(ctlBitmap.Width, _
                                     ctlBitmap.Height)
            Plot = System.Drawing.Graphics.FromImage(memoryImage)
            Plot.DrawImage(ctlBitmap, 0, 0)
            Plot.Dispose()
        End If

        ' The chosen inversion and quality are kept in the fields bInvertJPEG and iJPEGQuality.
        bInvertJPEG = Invert
        iJPEGQuality = iQuality
        If bInvertJPEG Then
            ' The -1 diagonal and the final row of 1s map each colour channel c to 1 - c, while
            ' alpha is left unchanged. The copy in Bitmap1 serves as the source because
            ' memoryImage is the destination.
            Dim PlotAttributes As New ImageAttributes()
            ' Set the color matrix so that all colors are inverted
            Dim singleColorOnly As ColorMatrix = New ColorMatrix(New Single()() _
                                                                 {New Single() {-1, 0, 0, 0, 0}, New Single() _
                                                                  {0, -1, 0, 0, 0}, New Single() {0, 0, -1, 0, 0}, New Single() _
                                                                  {0, 0, 0, 1, 0}, New Single() {1, 1, 1, 0, 1}})
            ' Assign the color matrix to the image, use the default color adjustment
            PlotAttributes.SetColorMatrix(singleColorOnly)

            ' Re-create the same image as the memoryImage image in Bitmap1
            Bitmap1 = New Bitmap(memoryImage)
            ' Get a graphics object from memoryImage
            Plot = System.Drawing.Graphics.FromImage(memoryImage)

            ' Draw the image with the specified ImageAttributes
            ' use unit for the all these drawing is pixel.
            Plot.DrawImage(Bitmap1, New Rectangle(0, 0, memoryImage.Width, _
                                                  memoryImage.Height), 0, 0, memoryImage.Width, _
                           memoryImage.Height, GraphicsUnit.Pixel, PlotAttributes)
            Plot.Dispose()
            Bitmap1.Dispose()
        End If
        Try
            Dim myImageCodecInfo As ImageCodecInfo
            Dim myEncoderParameters As EncoderParameters
            ' GetEncoderInfo falls back to the first installed encoder if none matches image/jpeg,
            ' and iQuality is passed to the encoder as given.
            myImageCodecInfo = GetEncoderInfo("image/jpeg")
            myEncoderParameters = New EncoderParameters(1)
            myEncoderParameters.Param(0) = New EncoderParameter(Encoder.Quality, iQuality)
            memoryImage.Save(Filename, myImageCodecInfo, myEncoderParameters)
        Catch
            ' A save failure is only reported to the user; the image is still disposed and the
            ' view redrawn.
            MsgBox("There was an error saving the JPEG.", MsgBoxStyle.Critical, "File Error")
        End Try
        memoryImage.Dispose()
        ' iPreviewMode is 0 again, so this redraws ctlBitmap in the normal layout, and the
        ' on-screen marker table takes the place of the report one.
        Call SetUpControl()
        If ShowMarkerTable Then DrawMarkerTable()
    End Sub

    ''' <summary>
    ''' Searches the installed encoders in order for an exact MIME type match. When none matches,
    ''' the first encoder is returned rather than Nothing.
    ''' </summary>
    Public Function GetEncoderInfo(ByVal MYmimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim myEncoders() As ImageCodecInfo

        myEncoders = ImageCodecInfo.GetImageEncoders()

        j = 0
        While j < myEncoders.Length
            If myEncoders(j).MimeType = MYmimeType Then
                Return myEncoders(j)
            End If
            j = j + 1
        End While
        Return myEncoders(0)
    End Function
#End Region
    Public Function TraceType() As String
        ' Passes the model's trace type through; SavePreset writes the same value.
        TraceType = ixremexModel.TraceType
    End Function
    Public Function TraceExtension() As String
        ' The check ignores case; any other name is reported as IXREMEX.
        If CurrentFileName.ToLower().EndsWith(".fmspa") Then
            Return "FMSPA"
        Else
            Return "IXREMEX"
        End If

    End Function

    Public Property SetFileDirectory() As String
        Get
            ' A plain wrapper over filePathName that applies no checks to the value.
            Return filePathName
        End Get
        Set(ByVal Value As String)
            filePathName = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes an XML preset of the application type, time or frequency domain, current X limits and
    ''' twelve markers to a file the user picks. The start folder is the registry value Folder when
    ''' it names an existing directory, and the startup folder otherwise. The chosen folder is
    ''' written back only after OK, and any exception shows a generic message.
    ''' </summary>
    Public Sub SavePreset()
        Try
            Dim presetFilePath As String = CStr(currentFolderRegKey.GetValue("Folder", String.Empty))
            If (presetFilePath Is Nothing) = True Or presetFilePath = String.Empty Or Not Directory.Exists(presetFilePath) Then
                presetFilePath = Application.StartupPath
            End If

            SaveFileDialog.InitialDirectory = presetFilePath
            SaveFileDialog.FileName = Path.GetFileNameWithoutExtension(CurrentFile) + ".xml"
            SaveFileDialog.Filter = "XML Files (*.xml*)|*.xml"
            SaveFileDialog.OverwritePrompt = True
            If (SaveFileDialog.ShowDialog() = DialogResult.OK) Then
                Dim presetFileName As String = SaveFileDialog.FileName

                ' The preset calls run in a fixed order, with each Add...Preset call before its
                ' matching Add...Element calls; ZeroSpan selects the Time domain.
                preset.CreatePresetXML(presetFileName)
                preset.AddApplicationPreset()
                preset.AddApplicationTypeElement(ixremexModel.TraceType)
                If ZeroSpan Then
                    preset.AddApplicationDomainElement("Time")
                Else
                    preset.AddApplicationDomainElement("Frequency")
                End If
                preset.AddGraphLimitsPreset()
                ' The live MinX and MaxX are stored here, not the Def values.
                preset.AddGraphLimitsElement(MinX, MaxX)
                preset.AddMarkerPreset()
                Dim markerIndex As Integer = 0
                ' Markers 0 through 11 are written with labels 1 to 12, so Markers must hold at
                ' least twelve entries.
                Do While markerIndex <= 11
                    ' The frequency is formatted and parsed with the same nfi, so the value
                    ' written is the one its text form represents.
                    Dim frequency As Double = Double.Parse(Markers(markerIndex).Freq.ToString(nfi), nfi)
                    preset.AddMarkerElement((markerIndex + 1).ToString(), frequency, Markers(markerIndex).Point,
                                        Markers(markerIndex).Power, Markers(markerIndex).State, CInt(Markers(markerIndex).Ref))
                    frequency = Double.Parse(Markers(markerIndex).Freq.ToString(nfi), nfi)
                    markerIndex += 1
                Loop
                currentFolderRegKey.SetValue("Folder", Path.GetDirectoryName(SaveFileDialog.FileName))
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred while generating the Preset file.")
        End Try
    End Sub

End Class
