Imports Raptor
Imports System.Text.RegularExpressions

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

#Region " Limit Line Functions "

    ''' <summary>
    ''' Entry point for loading limits. Only the AppVersion below 4 branch reads flat keys itself,
    ''' and only that branch sets UpperDefault and LowerDefault, which checkLimitLines later uses as
    ''' reset levels.
    ''' </summary>
    Private Sub ReadLimitValues()
        Dim limitValue As Double, Nd As Short, sN As String
        Dim iVal As Integer

        ' AppVersion picks the stored format: below 4 is flat KEY=value text, 4 up to 5 uses "#
        ' Upper Limit" / "# Lower Limit" sections, and 5 or above is read through raptorAdapter, or from
        ' the text for a legacy VNA file.
        If AppVersion < 4 Then
            ' LIM_FREQUENCY LIM_MAGNITUDE LIM_LINESTYLR_UP LIM_LINESTYLE_LO
            iVal = Val(ExtractParameter(TraceData, "LIM_LFLAGS_UP-1", -1, 1, ""))
            ' Assigning the Integer mask result to the Boolean field turns any nonzero bit into
            ' True.
            GraphBoxes(MyData.ActiveChannel).bShowUpperLimit = (iVal And LIMIT_FLAG_ON)

            iVal = Val(ExtractParameter(TraceData, "LIM_LFLAGS_LO-1", -1, 1, ""))
            GraphBoxes(MyData.ActiveChannel).bShowLowerLimit = (iVal And LIMIT_FLAG_ON)

            ' The stored node count is taken as written, then clipped to 40 on the next line.
            GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) = Val(ExtractParameter(TraceData, "LIM_NUMPTS_UP-1", -1, 1, ""))
            If GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) > 40 Then GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) = 40

            ' With a count of 0 this is -1, so the loop body never runs and no node is read.
            Dim lastUpperNode As Short = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) - 1
            For Nd = 0 To lastUpperNode
                ' An empty format string gives plain digits, so the keys are LIM_FREQNC_UP0,
                ' LIM_FREQNC_UP1 and so on, with no padding.
                sN = Format(Nd, "")
                limitValue = rVal(ExtractParameter(TraceData, "LIM_FREQNC_UP" & sN, -1, 1, ""))
                ' A frequency above 100000 is divided by 1e9. For example, +1.50000e+07 becomes
                ' 0.015.
                If (limitValue > 100000) Then limitValue = limitValue / 1000000000
                ' Nonzero frequencies below 1e-6 are scaled up by 1e6. For example, 2e-8 becomes
                ' 0.02.
                If (limitValue <> 0 And limitValue < 0.000001) Then limitValue = limitValue * 1000000
                GraphBoxes(MyData.ActiveChannel).LimitLines(0, 0, Nd) = limitValue
                limitValue = rVal(ExtractParameter(TraceData, "LIM_MAGNTD_UP" & sN, -1, 1, ""))
                ' A magnitude whose absolute value is above 1000 is treated as thousandths. For
                ' example, 17470 becomes 17.47.
                If (Math.Abs(limitValue) > 1000) Then limitValue = limitValue / 1000
                ' A magnitude still beyond ±200 after that scaling ends the line. If node 2 reads
                ' 250000 (250 after scaling), the count drops to 2 and the remaining nodes are
                ' ignored.
                If (Math.Abs(limitValue) > 200) Then
                    GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) = Nd
                    Exit For
                Else
                    GraphBoxes(MyData.ActiveChannel).LimitLines(0, 1, Nd) = limitValue
                End If
            Next

            ' LIM_NUMPTS_UP-1=2LIM_NUMPTS_LO-1=2LIM_FREQNC_UP0=+1.50000e+07LIM_MAGNTD_UP0=+1.74700e+01LIM_FREQNC_UP1=+6.00300e+07LIM_MAGNTD_UP1=+1.74700e+01
            'LIM_FREQNC_LO0=+1.50000e+07LIM_MAGNTD_LO0=-6.00000e+01LIM_FREQNC_LO1=+6.00300e+07LIM_MAGNTD_LO1=-6.00000e+01LIM_ACTVLN_FREQ-1=+1.50000e+08
            GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) = Val(ExtractParameter(TraceData, "LIM_NUMPTS_LO-1", -1, 1, ""))
            ' The lower line follows the same clip-to-40 and loop rules as the upper line.
            If GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) > 40 Then GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) = 40
            Dim lastLowerNode As Short = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) - 1
            For Nd = 0 To lastLowerNode
                sN = Format(Nd, "")
                limitValue = rVal(ExtractParameter(TraceData, "LIM_FREQNC_LO" & sN, -1, 1, ""))
                ' Lower frequencies get only the above-100000 division, not the small-value
                ' scale-up.
                If (limitValue > 100000) Then limitValue = limitValue / 1000000000
                GraphBoxes(MyData.ActiveChannel).LimitLines(1, 0, Nd) = limitValue
                limitValue = rVal(ExtractParameter(TraceData, "LIM_MAGNTD_LO" & sN, -1, 1, ""))
                If (Math.Abs(limitValue) > 1000) Then limitValue = limitValue / 1000
                ' As with the upper line, the first out-of-range magnitude cuts the lower node
                ' count at this node.
                If (Math.Abs(limitValue) > 200) Then
                    GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) = Nd
                    Exit For
                Else
                    GraphBoxes(MyData.ActiveChannel).LimitLines(1, 1, Nd) = limitValue
                End If
            Next
            ' Sets the reset levels used by checkLimitLines. Phase modes use ±120 and Smith uses
            ' 0.2/0.8. Every other mode uses 15% and 85% of the GraphBoxes(0) default Y span: with
            ' DefMinY -60 and DefMaxY 0, that gives Lower -51 and Upper -9.
            If (MyData.iDrawComplexMode = DrawModes.Phase Or MyData.iDrawComplexMode = _
                DrawModes.TwoPortPhase) Then
                GraphBoxes(MyData.ActiveChannel).LowerDefault = -120
                GraphBoxes(MyData.ActiveChannel).UpperDefault = 120
            ElseIf (MyData.iDrawComplexMode = DrawModes.Smith) Then
                GraphBoxes(MyData.ActiveChannel).LowerDefault = 0.2
                GraphBoxes(MyData.ActiveChannel).UpperDefault = 0.8
            Else
                ' These levels come from the default Y range of GraphBoxes(0), whichever channel
                ' is active.
                GraphBoxes(MyData.ActiveChannel).LowerDefault = GraphBoxes(0).DefMinY + _
                    0.15 * (GraphBoxes(0).DefMaxY - GraphBoxes(0).DefMinY)
                GraphBoxes(MyData.ActiveChannel).UpperDefault = GraphBoxes(0).DefMinY + _
                    0.85 * (GraphBoxes(0).DefMaxY - GraphBoxes(0).DefMinY)
            End If
        ElseIf AppVersion < 5 Then
            ReadLimitValuesNimble()
        ElseIf IsSPHVnaMode Then
            ReadLimitValuesDietPepsi()
        Else
            ReadLimitValuesRaptor()
        End If
    End Sub

    ' With Diet Pepsi 2.4 format the must assume that the data is sorted.  Some data sets
    ' more than one upper limit line and will fail on the lower limit line code if this assumption is made.

    Private Sub ReadLimitValuesNimble()
        ' Reads two text sections, from "# Upper Limit" to "# Lower Limit" and from "# Lower
        ' Limit" to "# Limit Done". Each section has a LIMIT_FLAG line followed by one
        ' LIMIT_POINTn line per node. Both sections are parsed inside a single Try, so an
        ' exception while parsing the upper section also skips the lower one.
        Dim Nd As Short, iVal As Integer
        Dim limitSection As String
        Dim fFrequncy, fMagnitude As Double
        Dim limitString As String


        ' All four boxes start with both lines hidden, so the lines stay hidden if a marker is
        ' missing and Substring throws into the empty Catch.
        GraphBoxes(0).bShowLowerLimit = False
        GraphBoxes(0).bShowUpperLimit = False

        GraphBoxes(1).bShowLowerLimit = False
        GraphBoxes(1).bShowUpperLimit = False

        GraphBoxes(2).bShowLowerLimit = False
        GraphBoxes(2).bShowUpperLimit = False

        GraphBoxes(3).bShowLowerLimit = False
        GraphBoxes(3).bShowUpperLimit = False

        limitString = TraceData
        Try
            Dim limitStartindex As Integer = TraceData.IndexOf("# Upper Limit")

            Dim limitEndIndex As Integer = TraceData.IndexOf("# Lower Limit", limitStartindex + 1)

            ' The section starts at the marker itself and stops just before the next marker.
            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)
            ' LIMIT_FLAG is looked up only inside the section, so the same key in the other
            ' section is not picked up.
            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))

            GraphBoxes(MyData.ActiveChannel).bShowUpperLimit = (iVal And LIMIT_FLAG_ON)
            If GraphBoxes(0).bShowUpperLimit = True Then
                Dim frequencyFactor As Single = 1000000000

                ' Distance modes divide the stored X values by 1000 instead of 1e9.
                If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                    frequencyFactor = 1000 'ft to thousands of feet
                End If

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                ' After the split, the first two elements come before the points and the last is
                ' the remainder before the next marker, hence minus 3. A section with 2 points
                ' splits into 5 elements and gives a count of 2.
                GraphBoxes(0).LimitNodeCount(0) = lines.Length - 3

                If GraphBoxes(0).LimitNodeCount(0) > 40 Then GraphBoxes(0).LimitNodeCount(0) = 40
                Dim lastNode As Short = GraphBoxes(0).LimitNodeCount(0) - 1
                For Nd = 0 To lastNode
                    ' Removing "LIMIT_POINTn=" leaves "frequency magnitude" separated by one
                    ' space. For example, "LIMIT_POINT0=15000000 17470" gives 0.015 and 17.47.
                    Dim tmpStr As String = lines(2 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, " ")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(0).LimitLines(0, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(0, 1, Nd) = fMagnitude
                Next
            End If


            'Search the substring for lower limits
            limitStartindex = TraceData.IndexOf("# Lower Limit")

            ' The lower section ends at "# Limit Done", so it must appear after "# Lower Limit"
            ' for Substring to get a positive length.
            limitEndIndex = TraceData.IndexOf("# Limit Done", limitStartindex + 1)

            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)

            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))
            GraphBoxes(MyData.ActiveChannel).bShowLowerLimit = (iVal And LIMIT_FLAG_ON)
            If GraphBoxes(0).bShowLowerLimit = True Then
                Dim frequencyFactor As Single = 1000000000

                If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                    frequencyFactor = 1000 'ft to thousands of feet
                End If

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                ' The same minus-3 rule applies: the points start at split element 2.
                GraphBoxes(0).LimitNodeCount(1) = lines.Length - 3

                If GraphBoxes(0).LimitNodeCount(1) > 40 Then GraphBoxes(0).LimitNodeCount(1) = 40
                Dim lastNode As Short = GraphBoxes(0).LimitNodeCount(1) - 1
                For Nd = 0 To lastNode
                    Dim tmpStr As String = lines(2 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, " ")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(0).LimitLines(1, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(1, 1, Nd) = fMagnitude
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills only GraphBoxes(0) from the channel-0 LimitLineControl returned by raptorAdapter, not
    ''' from the text. The upper and lower lines sit in separate Try blocks, so a failure on one
    ''' still lets the other load.
    ''' </summary>
    Private Sub ReadLimitValuesRaptor()

        If AppVersion >= 5 Then
            ' Version markers are removed from the shared TraceData itself, so every later reader
            ' of TraceData sees the stripped text.
            TraceData = TraceData.Replace("VERSION=2.0000", "")
            TraceData = TraceData.Replace("VERSION=0", "")
        End If

        Dim Nd As Short
        Dim fFrequncy, fMagnitude As Double
        Dim limitString As String


        GraphBoxes(0).bShowLowerLimit = False
        GraphBoxes(0).bShowUpperLimit = False

        GraphBoxes(1).bShowLowerLimit = False
        GraphBoxes(1).bShowUpperLimit = False

        GraphBoxes(2).bShowLowerLimit = False
        GraphBoxes(2).bShowUpperLimit = False

        GraphBoxes(3).bShowLowerLimit = False
        GraphBoxes(3).bShowUpperLimit = False
        limitString = TraceData

        Dim lowerLimitPoints, upperLimitPoints As List(Of Double)
        lowerLimitPoints = Nothing
        upperLimitPoints = Nothing
        Dim doLowerGraph As Boolean = False
        ' limitsCopy and the repeated GetLimits(0) calls both read the channel-0 limits.
        Dim limitsCopy As LimitLineControl = raptorAdapter.GetLimits(0)
        ' ActiveLineMode decides whether the segmented or the single point lists are drawn. For
        ' any other mode both lists stay Nothing.
        If (raptorAdapter.GetLimits(0).ActiveLineMode = LimitLineControl.LineMode.Segments) Then
            lowerLimitPoints = raptorAdapter.GetLimits(0).LowerSegmentedLimitPoints
            upperLimitPoints = raptorAdapter.GetLimits(0).UpperSegmentedLimitPoints
        ElseIf (raptorAdapter.GetLimits(0).ActiveLineMode = LimitLineControl.LineMode.Single) Then
            lowerLimitPoints = raptorAdapter.GetLimits(0).LowerSingleLimitPoints
            upperLimitPoints = raptorAdapter.GetLimits(0).UpperSingleLimitPoints
        End If



        Try

            ' The line is shown when either its segmented or its single form is enabled, whichever
            ' mode is active.
            GraphBoxes(0).bShowUpperLimit = raptorAdapter.GetLimits(0).SegmentedUpperLimitsEnabled Or raptorAdapter.GetLimits(0).SingleUpperLimitsEnabled
            ' This test looks at both the single and the segmented lists, but the points drawn
            ' come from the mode-selected list above. If that list is Nothing, the Count call
            ' throws into the empty Catch.
            Dim doUpperGraph As Boolean = limitsCopy.UpperSingleLimitPoints.Count > 0 Or limitsCopy.UpperSegmentedLimitPoints.Count > 0
            doLowerGraph = limitsCopy.LowerSingleLimitPoints.Count > 0 Or limitsCopy.LowerSegmentedLimitPoints.Count > 0

            If doUpperGraph Then
                'Search the substring for upper limits
                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitString, Environment.NewLine)
                ' The points list alternates frequency and magnitude, so each node uses two
                ' entries. Six values make three nodes.
                GraphBoxes(0).LimitNodeCount(0) = upperLimitPoints.Count / 2

                If GraphBoxes(0).LimitNodeCount(0) > 40 Then GraphBoxes(0).LimitNodeCount(0) = 40

                Dim counter As Integer = 0
                For Nd = 0 To CShort(GraphBoxes(0).LimitNodeCount(0) - 1)

                    ' Frequency is divided by 1e6 and magnitude is used as stored. For example,
                    ' 15000000 becomes 15.
                    fFrequncy = upperLimitPoints(counter) / 1000000
                    fMagnitude = upperLimitPoints(counter + 1)


                    GraphBoxes(0).LimitLines(0, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(0, 1, Nd) = fMagnitude

                    ' Advancing by 2 keeps counter on the frequency entry of the next pair.
                    counter += 2

                Next
            End If
        Catch ex As Exception

        End Try
        limitString = TraceData
        Try

            ' The lower flag is set in its own Try, so a failure while loading the upper line does
            ' not stop it.
            GraphBoxes(0).bShowLowerLimit = raptorAdapter.GetLimits(0).SegmentedLowerLimitsEnabled Or raptorAdapter.GetLimits(0).SingleLowerLimitsEnabled
            If doLowerGraph Then
                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitString, Environment.NewLine)
                ' The same pairing applies: the node count is half the number of entries.
                GraphBoxes(0).LimitNodeCount(1) = lowerLimitPoints.Count / 2

                If GraphBoxes(0).LimitNodeCount(1) > 40 Then GraphBoxes(0).LimitNodeCount(1) = 40
                Dim counter As Integer = 0
                For Nd = 0 To CShort(GraphBoxes(0).LimitNodeCount(1) - 1)

                    fFrequncy = lowerLimitPoints(counter) / 1000000
                    fMagnitude = lowerLimitPoints(counter + 1)


                    GraphBoxes(0).LimitLines(1, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(1, 1, Nd) = fMagnitude

                    counter += 2
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Reads up to four text sections: "Upper Limit0", "Lower Limit0", "Upper Limit1" and "Lower
    ''' Limit1". Each runs to the next marker, or to "# Limit Done" when that marker is absent. Each
    ''' section has its own Try, so one bad section leaves the others loaded. Results go to
    ''' GraphBoxes(0) and GraphBoxes(1).
    ''' </summary>
    Private Sub ReadLimitValuesDietPepsi()

        If AppVersion >= 5 Then
            TraceData = TraceData.Replace("VERSION=2.0000", "")
            TraceData = TraceData.Replace("VERSION=0", "")
        End If


        Dim Nd As Short, iVal As Integer
        Dim LimType As Integer
        Dim limitSection As String
        Dim fFrequncy, fMagnitude As Double
        Dim limitString As String


        GraphBoxes(0).bShowLowerLimit = False
        GraphBoxes(0).bShowUpperLimit = False

        GraphBoxes(1).bShowLowerLimit = False
        GraphBoxes(1).bShowUpperLimit = False

        GraphBoxes(2).bShowLowerLimit = False
        GraphBoxes(2).bShowUpperLimit = False

        GraphBoxes(3).bShowLowerLimit = False
        GraphBoxes(3).bShowUpperLimit = False
        limitString = TraceData

        Try
            Dim limitStartindex As Integer
            Dim limitEndIndex As Integer
            ' The channel-1 or channel-0 upper section is chosen by ActiveChannel, but either way
            ' the result is written to GraphBoxes(0).
            If MyData.ActiveChannel = 1 Then
                limitStartindex = TraceData.IndexOf("Upper Limit1")
                limitEndIndex = TraceData.IndexOf("Lower Limit1", limitStartindex + 1)
            Else
                limitStartindex = TraceData.IndexOf("Upper Limit0")
                limitEndIndex = TraceData.IndexOf("Lower Limit0", limitStartindex + 1)
            End If
            ' When the closing marker is not found, the section ends at "# Limit Done" instead.
            If limitEndIndex = -1 Then
                limitEndIndex = TraceData.IndexOf("# Limit Done")
            End If

            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)
            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))
            ' The explicit > 0 turns the masked flag into a Boolean.
            GraphBoxes(0).bShowUpperLimit = (iVal And LIMIT_FLAG_ON) > 0

            If GraphBoxes(0).bShowUpperLimit = True Then
                ' Only the low four bits of LIMIT_TYPE count, so LimType is 0 to 15. Below 9 the
                ' divisor is 1e9; from 9 up it is 1000. For example, 0x1A masks to 10 and selects
                ' 1000.
                LimType = CInt((Val(ExtractParameter(limitSection, "LIMIT_TYPE", -1, 1, ""))) And &HFL)
                Dim frequencyFactor As Single = 1000000000

                Select Case LimType
                    Case Is < 9
                        frequencyFactor = 1000000000
                    Case Is > 8
                        frequencyFactor = 1000 'ft to thousands of feet
                End Select

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                ' Three split lines come before the points and one remainder line comes after
                ' them. A section with 3 points splits into 7 elements and gives a count of 3.
                GraphBoxes(0).LimitNodeCount(0) = lines.Length - 4

                If GraphBoxes(0).LimitNodeCount(0) > 40 Then GraphBoxes(0).LimitNodeCount(0) = 40
                Dim lastNode As Short = GraphBoxes(0).LimitNodeCount(0) - 1
                For Nd = 0 To lastNode
                    Dim tmpStr As String = lines(3 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    ' The "\s" pattern splits on every single whitespace character. With two
                    ' spaces between the numbers, splitNum(1) is empty and the magnitude becomes
                    ' 0.
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, "\s")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(0).LimitLines(0, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(0, 1, Nd) = fMagnitude
                Next
            End If
        Catch ex As Exception

        End Try
        'Lower Limit
        limitString = TraceData
        Try
            Dim limitStartindex As Integer
            Dim limitEndIndex As Integer
            limitStartindex = TraceData.IndexOf("Lower Limit0")
            ' The channel-0 lower section ends where the channel-1 upper section begins, or at "#
            ' Limit Done" in a single-channel file.
            limitEndIndex = TraceData.IndexOf("Upper Limit1", limitStartindex + 1)
            If limitEndIndex = -1 Then
                limitEndIndex = TraceData.IndexOf("# Limit Done")
            End If

            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)
            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))
            GraphBoxes(0).bShowLowerLimit = (iVal And LIMIT_FLAG_ON) > 0

            If GraphBoxes(0).bShowLowerLimit = True Then
                LimType = CInt((Val(ExtractParameter(limitSection, "LIMIT_TYPE", -1, 1, ""))) And &HFL)
                Dim frequencyFactor As Single = 1000000000
                Select Case LimType
                    Case Is < 9
                        frequencyFactor = 1000000000
                    Case Is > 8
                        frequencyFactor = 1000 'ft to thousands of feet
                End Select

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                GraphBoxes(0).LimitNodeCount(1) = lines.Length - 4

                If GraphBoxes(0).LimitNodeCount(1) > 40 Then GraphBoxes(0).LimitNodeCount(1) = 40
                Dim lastNode As Short = GraphBoxes(0).LimitNodeCount(1) - 1
                For Nd = 0 To lastNode
                    Dim tmpStr As String = lines(3 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, "\s")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(0).LimitLines(1, 0, Nd) = fFrequncy
                    GraphBoxes(0).LimitLines(1, 1, Nd) = fMagnitude
                Next
            End If
        Catch ex As Exception

        End Try

        limitString = TraceData
        Try
            Dim limitStartindex As Integer
            Dim limitEndIndex As Integer
            ' The channel-1 upper section always goes to GraphBoxes(1), whatever the active
            ' channel.
            limitStartindex = TraceData.IndexOf("Upper Limit1")
            limitEndIndex = TraceData.IndexOf("Lower Limit1", limitStartindex + 1)
            If limitEndIndex = -1 Then
                limitEndIndex = TraceData.IndexOf("# Limit Done")
            End If


            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)
            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))
            GraphBoxes(1).bShowUpperLimit = (iVal And LIMIT_FLAG_ON) > 0

            If GraphBoxes(1).bShowUpperLimit = True Then
                LimType = CInt((Val(ExtractParameter(limitSection, "LIMIT_TYPE", -1, 1, ""))) And &HFL)
                Dim frequencyFactor As Single = 1000000000
                Select Case LimType
                    Case Is < 9
                        frequencyFactor = 1000000000
                    Case Is > 8
                        frequencyFactor = 1000 'ft to thousands of feet
                End Select

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                GraphBoxes(1).LimitNodeCount(0) = lines.Length - 4

                If GraphBoxes(1).LimitNodeCount(0) > 40 Then GraphBoxes(1).LimitNodeCount(0) = 40
                Dim lastNode As Short = GraphBoxes(1).LimitNodeCount(0) - 1
                For Nd = 0 To lastNode
                    Dim tmpStr As String = lines(3 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, "\s")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(1).LimitLines(0, 0, Nd) = fFrequncy
                    GraphBoxes(1).LimitLines(0, 1, Nd) = fMagnitude
                Next
            End If
        Catch ex As Exception

        End Try
        limitString = TraceData
        Try
            Dim limitStartindex As Integer
            Dim limitEndIndex As Integer
            limitStartindex = TraceData.IndexOf("Lower Limit1")
            ' The last section runs to the end of TraceData.
            limitEndIndex = TraceData.Length
            If limitEndIndex = -1 Then
                limitEndIndex = TraceData.IndexOf("# Limit Done")
            End If


            limitSection = TraceData.Substring(limitStartindex, limitEndIndex - limitStartindex)
            iVal = Val(ExtractParameter(limitSection, "LIMIT_FLAG", -1, 1, ""))
            ' The channel-1 lower section uses the same flag, LIMIT_TYPE and point layout as the
            ' other three sections.
            GraphBoxes(1).bShowLowerLimit = (iVal And LIMIT_FLAG_ON) > 0

            If GraphBoxes(1).bShowLowerLimit = True Then
                LimType = CInt((Val(ExtractParameter(limitSection, "LIMIT_TYPE", -1, 1, ""))) And &HFL)
                Dim frequencyFactor As Single = 1000000000
                Select Case LimType
                    Case Is < 9
                        frequencyFactor = 1000000000
                    Case Is > 8
                        frequencyFactor = 1000 'ft to thousands of feet
                End Select

                Dim lines() As String
                lines = System.Text.RegularExpressions.Regex.Split(limitSection, Environment.NewLine)
                GraphBoxes(1).LimitNodeCount(1) = lines.Length - 4

                If GraphBoxes(1).LimitNodeCount(1) > 40 Then GraphBoxes(1).LimitNodeCount(1) = 40
                Dim lastNode As Short = GraphBoxes(1).LimitNodeCount(1) - 1
                For Nd = 0 To lastNode
                    Dim tmpStr As String = lines(3 + Nd).Replace("LIMIT_POINT" & CInt(Nd) & "=", "")
                    Dim splitNum() As String
                    splitNum = System.Text.RegularExpressions.Regex.Split(tmpStr, "\s")
                    fFrequncy = Val(splitNum(0)) / frequencyFactor
                    fMagnitude = Val(splitNum(1)) / 1000
                    GraphBoxes(1).LimitLines(1, 0, Nd) = fFrequncy
                    GraphBoxes(1).LimitLines(1, 1, Nd) = fMagnitude
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns a Y level a given percentage down from MaxY of the active box. With MinY -60, MaxY 0
    ''' and percent 5, the result is 0 - 60 * 0.05 = -3. DistRL, CableLoss and ReturnLoss graphs
    ''' take the second formula.
    ''' </summary>
    Private Function getDefaultUpperLimitValue(ByVal percent As Single) As Single
        Dim value As Single = 0
        If Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.DistRL) _
            And Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.CableLoss) _
            And Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.ReturnLoss) Then
            Dim min = GraphBoxes(MyData.ActiveChannel).MinY
            Dim max = GraphBoxes(MyData.ActiveChannel).MaxY
            value = max - ((max - min) * (percent / 100.0))
        Else
            Dim max = GraphBoxes(MyData.ActiveChannel).MaxY
            Dim min = GraphBoxes(MyData.ActiveChannel).MinY
            value = max + ((min - max) * (percent / 100.0))
        End If

        Return value
    End Function

    ''' <summary>
    ''' Returns a Y level a given percentage up from MinY. With MinY -60, MaxY 0 and percent 5, the
    ''' result is -60 + 3 = -57.
    ''' </summary>
    Private Function getDefaultLowerLimitValue(ByVal percent As Single) As Single
        Dim value As Single = 0
        If Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.DistRL) _
            And Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.CableLoss) _
            And Not (GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.ReturnLoss) Then
            Dim min = GraphBoxes(MyData.ActiveChannel).MinY
            Dim max = GraphBoxes(MyData.ActiveChannel).MaxY
            value = min + ((max - min) * (percent / 100.0))
        Else
            Dim max = GraphBoxes(MyData.ActiveChannel).MaxY
            Dim min = GraphBoxes(MyData.ActiveChannel).MinY
            value = min - ((min - max) * (percent / 100.0))
        End If

        Return value
    End Function

    ''' <summary>
    ''' Run after limits are loaded. A line with fewer than two nodes is rebuilt 5% inside the Y
    ''' range. A line whose first or last X node falls outside DefMinX..DefMaxX of GraphBoxes(0), as
    ''' judged by OutOfRange, is rebuilt at UpperDefault or LowerDefault if the user agrees.
    ''' </summary>
    Private Sub checkLimitLines()

        Dim result As MsgBoxResult

        Dim XMin As Single, XMax As Single
        XMin = GraphBoxes(0).DefMinX
        XMax = GraphBoxes(0).DefMaxX
        ' The upper count is read from GraphBoxes(0), while the node values below come from the
        ' active channel's box.
        Dim iCnt = GraphBoxes(0).LimitNodeCount(0) - 1
        ' A count of 0 or 1 gives iCnt < 1, so a single-node line is replaced the same way as an
        ' empty one.
        If iCnt < 1 Then
            Dim defaultUpperLimit = getDefaultUpperLimitValue(5)
            Call ResetLimitLine(0, defaultUpperLimit)


        Else
            ' Only the first and last nodes are tested, because the nodes are expected to be in X
            ' order.
            If OutOfRange(GraphBoxes(MyData.ActiveChannel).LimitLines(0, 0, 0), XMin, XMax) _
            Or OutOfRange(GraphBoxes(MyData.ActiveChannel).LimitLines(0, 0, _
            iCnt), XMin, XMax) Then
                result = MsgBox("The limit line extends beyond the range of this measurement." & _
                        vbCrLf & "Would you like to reset the line to match the measurement range?", _
                        vbYesNo Or MsgBoxStyle.Information, "Verify Limit Lines")
                If result = MsgBoxResult.Yes Then
                    Call ResetLimitLine(0, GraphBoxes(MyData.ActiveChannel).UpperDefault)
                End If
            End If
        End If

        ' The lower count comes from the active channel's box.
        iCnt = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) - 1
        If iCnt < 1 Then
            Dim defaultLowerLimit = getDefaultLowerLimitValue(5)
            Call ResetLimitLine(1, defaultLowerLimit)

        Else
            If OutOfRange(GraphBoxes(MyData.ActiveChannel).LimitLines(1, 0, 0), XMin, XMax) _
            Or OutOfRange(GraphBoxes(MyData.ActiveChannel).LimitLines(1, 0, _
            iCnt), XMin, XMax) Then
                ' The lower line has no prompt of its own; it acts on the answer given for the
                ' upper line.
                If result = MsgBoxResult.Yes Then
                    Call ResetLimitLine(1, GraphBoxes(MyData.ActiveChannel).LowerDefault)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces a limit line with a flat two-node line inset 0.25% from each end of the default X
    ''' span. With DefMinX 0 and DefMaxX 6, the nodes sit at X 0.015 and 5.985, both at Y = Value.
    ''' </summary>
    Private Sub ResetLimitLine(ByVal Index As Integer, ByVal Value As Single)
        GraphBoxes(MyData.ActiveChannel).LimitNodeCount(Index) = 2
        GraphBoxes(MyData.ActiveChannel).LimitLines(Index, 0, 0) = GraphBoxes(0).DefMinX + _
                    0.0025 * (GraphBoxes(0).DefMaxX - GraphBoxes(0).DefMinX)
        GraphBoxes(MyData.ActiveChannel).LimitLines(Index, 0, 1) = GraphBoxes(0).DefMinX + _
            0.9975 * (GraphBoxes(0).DefMaxX - GraphBoxes(0).DefMinX)
        GraphBoxes(MyData.ActiveChannel).LimitLines(Index, 1, 0) = Value
        GraphBoxes(MyData.ActiveChannel).LimitLines(Index, 1, 1) = Value
    End Sub

    ''' <summary>
    ''' Hit-tests the mouse-down point against every limit node of the active channel. m and n are
    ''' the click offsets from the box's top-left corner and are compared with the ScaleX/ScaleY
    ''' position of each node. A node within 3 units on both axes becomes ActiveLine/ActiveNode. The
    ''' loops do not stop at the first hit, so the last matching node wins.
    ''' </summary>
    Private Function PickupLimitLine(ByRef gBox As GraphBox) As Boolean
        Dim bHaul As Boolean = False
        Dim sBox As MyBox = gBox.Location
        Dim m As Single = DistX0 - sBox.Left
        Dim n As Single = DistY0 - sBox.Top

        If InBox(DistX0, DistY0, sBox) Then
            ' The selection is cleared only when the click is inside the box, so a miss inside the
            ' box deselects, while a click outside leaves the old selection and returns False.
            GraphBoxes(MyData.ActiveChannel).ActiveLine = -1
            GraphBoxes(MyData.ActiveChannel).ActiveNode = -1
            Dim Lc As Short, Nd As Short, x0 As Integer, y0 As Integer
            For Lc = 0 To 1
                Dim lastNode As Short = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(Lc) - 1
                For Nd = 0 To lastNode
                    x0 = ScaleX(GraphBoxes(MyData.ActiveChannel).LimitLines(Lc, 0, _
                        Nd), gBox)
                    y0 = ScaleY(GraphBoxes(MyData.ActiveChannel).LimitLines(Lc, 1, _
                        Nd), gBox)
                    ' Both axes must be within 3 units, so the hit area is a small square around
                    ' the node.
                    If Math.Abs(m - x0) < 3 And Math.Abs(n - y0) < 3 Then
                        GraphBoxes(MyData.ActiveChannel).ActiveLine = Lc
                        GraphBoxes(MyData.ActiveChannel).ActiveNode = Nd
                        bHaul = True
                    End If
                Next
            Next
        End If
        Return bHaul
    End Function

#End Region

End Class
