' Builds a Touchstone two-port export of the active trace and handles the view's popup-menu
' commands: editing limit-line nodes, marker and text display choices, mouse modes, zoom undo,
' resizing and drag-and-drop overlays. The node editors all work on
' GraphBoxes(MyData.ActiveChannel), using its ActiveLine and ActiveNode to pick the node. In each
' LimitLines(line, k, node) entry, k = 0 holds the frequency and k = 1 the power. Each editor
' first resolves the stored point DistX0, DistY0 through WhichBox and acts only on a linear box.
' Most handlers end with SetUpControl so the display is rebuilt from the changed state.
Imports System.IO
Imports System.Math

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ' Modern API interface

#Region " Exports Data "
    ''' <summary>
    ''' Builds the whole file text in strHeader (header lines, then one row per sweep point). It
    ''' asks for a filename only if none with an extension was passed, then writes the text in one
    ''' go. It returns True only when the write succeeds, and False on a cancelled dialog or a write
    ''' error.
    ''' </summary>
    Private Function Exports2p(ByVal Filename As String) As Boolean

        Dim tempMemo As String = ""
        Dim measurementDate As String
        Dim S11R As Double
        Dim S11I As Double
        Dim S21R As Double
        Dim S21I As Double
        Dim FileEnding As String
        Dim extpos As Integer
        Dim Res As Boolean
        Dim i As Integer
        Dim RP As Double
        Dim Mag As Double

        'Exports to s2p

        Dim lastPointIndex As Integer = Val(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1, "")) - 1

        ' Res stays False unless the write at the end completes.
        Res = False

        ' Top text
        Dim strVersion As String = Application.ProductVersion.ToString
        Dim strHeader As String = "!Exported from Rendalor Master Software Tools (" & strVersion.Substring(0, strVersion.Length - 2) & ")" & vbCrLf

        strHeader &= "!Original file: " & NoPath(CurrentFile) & vbCrLf

        ' The test passes only when the DATE parameter splits on "-" into at least seven fields.
        If UBound(Split(ExtractParameter(TraceData, "DATE", -1, 1, ""), "-")) > 5 Then
            measurementDate = raptorAdapter.MeasurementDate
            strHeader &= "!Measurement date: " & measurementDate & vbCrLf
        End If

        ' Modern API: Get Date directly from adapter
        measurementDate = raptorAdapter.MeasurementDate
        strHeader &= "!Measurement date: " & measurementDate & vbCrLf

        ' s2pMode selects the row format: 0 gives real/imaginary, 1 gives magnitude/angle, and any
        ' other value gives dB/angle. The "#" option line tells a Touchstone reader which one it
        ' is, and FileEnding feeds the suggested filename.
        If (s2pMode = 0) Then
            'make for s2p
            strHeader &= "# MHz S RI R " & s2pImpedence & vbCrLf
            strHeader &= "! FREQ.MHZ" & vbTab & "  S11Real" & vbTab & "  S11Imag" & vbTab & "  S21Real" & vbTab & "  S21Imag" & vbTab & "  S12Real" & vbTab & "  S12Imag" & vbTab & "  S22Real" & vbTab & "  S22Imag" & vbCrLf
            FileEnding = "_RI.s2p"
        ElseIf (s2pMode = 1) Then
            strHeader &= "# MHz S MA R " & s2pImpedence & vbCrLf
            strHeader &= "! FREQ.MHZ" & vbTab & "  S11Mag" & vbTab & "    S11A" & vbTab & "  S21Mag" & vbTab & "    S21A" & vbTab & "  S12Mag" & vbTab & "    S12A" & vbTab & "  S22Mag" & vbTab & "    S22A" & vbCrLf
            FileEnding = "_MA.s2p"
        Else
            'DB
            strHeader &= "# MHz S DB R " & s2pImpedence & vbCrLf
            strHeader &= "! FREQ.MHZ" & vbTab & "  S11DB" & vbTab & "    S11A" & vbTab & "  S21DB " & vbTab & "    S21A" & vbTab & "  S12DB" & vbTab & "    S12A" & vbTab & "  S22DB" & vbTab & "    S22A" & vbCrLf
            FileEnding = "_DB.s2p"
        End If

        TraceData.IndexOf("<APP_DATA>")

        'Read data
        If AppVersion >= 5 Then
            ' From AppVersion 5 on, the point count comes from the adapter's SweepResolution
            ' setting instead of UI_DATA_POINTS; a resolution of 201 gives lastPointIndex 200 and
            ' 201 data rows.
            lastPointIndex = raptorAdapter.GetAppModeSetting(Of Integer)("SweepResolution") - 1
        End If

        Dim tracePoints() As Single = raptorAdapter.GetTracePoints(0)
        ' The frequencies are divided by 1e6 below to match the "MHz" unit declared in the option
        ' line.
        Dim freq() As Double = raptorAdapter.FrequencyPoints

        For i = 0 To lastPointIndex Step 1
            Dim testgrp As String() = System.Text.RegularExpressions.Regex.Split(measurementDate.Trim, "[\s]*=[\s]*|[\s]*,[\s]*|[\s][\s]*")

            ' Trace points are interleaved real/imaginary pairs, so point i sits at 2i and 2i+1.
            ' The array must hold at least 2*(lastPointIndex+1) values.
            S11R = tracePoints(i * 2)
            S11I = tracePoints(i * 2 + 1)

            ' S21/S12 is (0,0) for 1-port VNA; hardcode zero
            S21R = 0.0
            S21I = 0.0

            ' Each row starts with the frequency in MHz at six decimals, so 145500000 becomes
            ' "145.500000", formatted through nfi like every other number in the row.
            tempMemo = (freq(i) / 1000000.0).ToString("0.000000", nfi)

            If (s2pMode = 0) Then
                tempMemo &= vbTab & " " & S11R.ToString("0.000000", nfi)
                tempMemo &= vbTab & " " & S11I.ToString("0.000000", nfi)
                tempMemo &= vbTab & " " & S21R.ToString("0.000000", nfi)
                tempMemo &= vbTab & " " & S21I.ToString("0.000000", nfi)
                ' Writes a real/imaginary row with nine columns to match the header, with S12 and
                ' S22 written as zeros after the S11 and S21 pairs.
                strHeader &= tempMemo & vbTab & " 0.000000" & vbTab & " 0.000000" & vbTab & " 0.000000" & vbTab & " 0.000000" & vbCrLf
            ElseIf (s2pMode = 1) Then
                'MA
                'return Mag ang for either reflection or tranmittion
                If (S11R = 0 And S11I = 0) Then
                    'avoid DivByZero
                    tempMemo &= vbTab & "0.000000" & vbTab & "0.000000"
                Else
                    ' The magnitude is the length of the complex value, so S11R = 0.6 and S11I =
                    ' 0.8 give Mag = 1.000000.
                    Mag = Sqrt(S11R * S11R + S11I * S11I)
                    ' 45 / Atan(1) equals 180/π, which turns the Atan2 result from radians to
                    ' degrees; for (0.6, 0.8) the angle is about 53.130102.
                    RP = (45 / Math.Atan(1)) * Math.Atan2(S11I, S11R)
                    tempMemo &= vbTab & " " & Mag.ToString("0.000000", nfi)
                    tempMemo &= vbTab & " " & RP.ToString("0.000000", nfi)
                End If

                If (S11R = S21R And S11I = S21I) Then
                    'avoid DivByZero
                    tempMemo &= vbTab & "0.000000" & vbTab & "0.000000"
                Else
                    ' S21 is always zero at this point, so whenever this branch runs it writes
                    ' magnitude 0 and angle 0, because Math.Atan2(0, 0) returns 0.
                    Mag = Sqrt(S21R * S21R + S21I * S21I)
                    RP = (45 / Math.Atan(1)) * Math.Atan2(S21I, S21R)
                    tempMemo &= vbTab & " " & Mag.ToString("0.000000", nfi)
                    tempMemo &= vbTab & " " & RP.ToString("0.000000", nfi)
                End If
                ' Ends the magnitude/angle row with zero magnitude and angle for S12 and S22.
                strHeader &= tempMemo & vbTab & "0.000000" & vbTab & "0.000000" & vbTab & "0.000000" & vbTab & "0.000000" & vbCrLf
            Else
                'DB
                'return Mag ang for either reflection or tranmittion
                If (S11R = 0 And S11I = 0) Then
                    'avoid DivByZero
                    tempMemo &= vbTab & "  -200   " & vbTab & "  -200"
                Else
                    ' The dB value is 20·log10 of the magnitude, so a magnitude of 0.5 is written
                    ' as about -6.020600. The zero-vector test above keeps Log10 from receiving 0
                    ' and returning negative infinity; -200 is written in that case instead.
                    Mag = Sqrt(S11R * S11R + S11I * S11I)
                    RP = (45 / Math.Atan(1)) * Math.Atan2(S11I, S11R)
                    tempMemo &= vbTab & " " & (20 * Log10(Mag)).ToString("0.000000", nfi)
                    tempMemo &= vbTab & " " & RP.ToString("0.000000", nfi)
                End If

                ' S21 is always zero here, so the dB row always carries -200 in both S21 columns.
                If (S21R = 0 And S21I = 0) Then
                    'avoid DivByZero
                    tempMemo &= vbTab & "  -200   " & vbTab & "  -200"
                Else
                    Mag = Sqrt(S21R * S21R + S21I * S21I)
                    RP = (45 / Math.Atan(1)) * Math.Atan2(S21I, S21R)
                    tempMemo &= vbTab & " " & (20 * Log10(Mag)).ToString("0.000000", nfi)
                    tempMemo &= vbTab & " " & RP.ToString("0.000000", nfi)
                End If
                ' S12 and S22 are written with the same -200 value used for a zero vector.
                strHeader &= tempMemo & vbTab & "  -200   " & vbTab & "  -200" & vbTab & "  -200   " & vbTab & "  -200" & vbCrLf
            End If
        Next i

        'If no filename was specified then ask for one
        If Filename.IndexOf(".") <= 0 Then
            'auto-enter a filename

            extpos = InStr(CurrentFile, ".")
            ' InStr is 1-based, so Left(extpos - 1) keeps the text before the first dot. With
            ' CurrentFile "trace.dat" and mode 1, the suggested name is "trace_MA.s2p".
            If (extpos > 0) Then
                SaveFileDialog.FileName = Strings.Left(CurrentFile, extpos - 1) & FileEnding
            Else
                SaveFileDialog.FileName = CurrentFile & FileEnding
            End If
            SaveFileDialog.DefaultExt = "s2p"
            SaveFileDialog.Filter = "s2p files (*.s2p)|*.s2p"
            SaveFileDialog.FilterIndex = 1
            SaveFileDialog.OverwritePrompt = True

            ' A cancelled dialog leaves without writing anything.
            If SaveFileDialog.ShowDialog() <> DialogResult.OK Then Return False
            Filename = SaveFileDialog.FileName
        End If

        'write the file out
        Try
            ' FreeFile hands out an unused VB file number. Output mode creates the file or
            ' truncates an existing one, and Print writes strHeader as is, with its own CRLF line
            ' ends.
            Dim fin As Integer = FreeFile()

            FileOpen(fin, Filename, OpenMode.Output)

            Print(fin, strHeader)

            FileClose(fin)

            Res = True

        Catch ex As Exception
            ' The message is shown and Res remains False, so the caller sees the failure.
            MsgBox("There was an error creating the export file." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Export CSV")
        End Try

        Return (Res)
    End Function


    ''' <summary>
    ''' Returns a copy of TraceData with the text from "CHECKSUM" through the end of its line
    ''' removed; TraceData itself is not changed.
    ''' </summary>
    Public Function StripCheckSum() As String

        Dim iHold, iHold2 As Integer
        Dim sHold As String

        'REMOVE CHECKSUM AND RAW DATA

        iHold = InStr(TraceData, "CHECKSUM")

        If iHold > 0 Then
            iHold2 = InStr(iHold, TraceData, vbCrLf)

            ' iHold and iHold2 are 1-based InStr positions. For "AB CHECKSUM=1" & vbCrLf & "X",
            ' iHold is 4, so Substring(0, 3) keeps "AB ". iHold2 is 14, the CR, and Substring(15)
            ' starts just after the LF at "X".
            sHold = TraceData.Substring(0, iHold - 1) & TraceData.Substring(iHold2 + 1)

            Return sHold
        Else
            Return TraceData
        End If

    End Function
#End Region

#Region " Edit Menu "
    ''' <summary>
    ''' Removes the active node from the active limit line. It runs only when WhichBox reports a
    ''' linear box and both an active line and an active node are set.
    ''' </summary>
    Private Sub menuDeleteNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeleteNode.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveNode >= 0 And GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 Then
            Dim nodeIndex As Short
            Dim firstNodeAfterActive As Short
            ' Each node after the active one moves down one slot to close the gap. With four nodes
            ' and ActiveNode 1, nodes 2 and 3 move into slots 1 and 2.
            firstNodeAfterActive = GraphBoxes(MyData.ActiveChannel).ActiveNode + 1
            For nodeIndex = firstNodeAfterActive To GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1
                GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex - 1) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex)
                GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex - 1) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex)
            Next
            ' The old last slot keeps a stale copy, but the lower count puts it outside the line.
            GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Inserts a node after the active node of the active limit line, but only in a linear box and
    ''' only while the line's count is no more than LimitUbound.
    ''' </summary>
    Private Sub menuAddNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddNode.Click
        Dim btWhich As BoxTypes
        Dim WhichPtr As GraphBox
        WhichPtr = WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveNode >= 0 And GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 Then
            If GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) <= LimitUbound Then
                ' A line with only one node has no neighbour to average with. A second node is
                ' therefore placed 10 pixels to the right of the first, at the same power.
                If GraphBoxes(MyData.ActiveChannel).ActiveNode = 0 And GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) = 1 Then
                    'special case
                    Dim TempBox As MyBox
                    TempBox = WhichPtr.Location
                    GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) = 2
                    Dim TestPosition As Single
                    ' ScaleX turns the first node's frequency into a pixel position in the box,
                    ' and InverseX turns the shifted position back into a frequency. The clamp
                    ' below keeps the new node inside the box width.
                    TestPosition = ScaleX(GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, 0), WhichPtr) + 10
                    If TestPosition > TempBox.Width Then
                        TestPosition = TempBox.Width
                    End If
                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, 1) = InverseX(TestPosition, WhichPtr)
                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, 1) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, 0)
                ElseIf GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1 Then
                    ' The count grows first, so the shifting loop below starts from the new last
                    ' slot.
                    GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) + 1
                    Dim nodeIndex As Short
                    ' Shifts nodes above ActiveNode up one slot, working from the end so that none
                    ' is overwritten. When the loop exits, nodeIndex equals ActiveNode + 1.
                    For nodeIndex = GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1 To GraphBoxes(MyData.ActiveChannel).ActiveNode + 2 Step -1
                        GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex - 1)
                        GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex - 1)
                    Next
                    ' The new node goes at the midpoint of the active node and the node that
                    ' followed it. With active node 1 at (100, -10) and node 2 at (200, -20), the
                    ' new node 2 is (150, -15), and the old node 2 moves to slot 3.
                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex) = (GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex - 1) + GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, nodeIndex)) / 2
                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex) = (GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex - 1) + GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, nodeIndex)) / 2
                End If
                SetUpControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives the active node the power of the node before it, which makes the segment leading into
    ''' it horizontal. Node 0 has no predecessor, so it needs ActiveNode &gt; 0.
    ''' </summary>
    Private Sub menuHorzLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHorzLeft.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveNode > 0 And GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 Then
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode - 1)
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Gives the active node the power of the node after it, which makes the segment leaving it
    ''' horizontal. It needs a following node, so the last node is not changed.
    ''' </summary>
    Private Sub menuHorzRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHorzRight.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 AndAlso GraphBoxes(MyData.ActiveChannel).ActiveNode >= 0 AndAlso GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1 Then
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode + 1)
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Gives the active node the frequency of the node before it, which makes the segment leading
    ''' into it vertical.
    ''' </summary>
    Private Sub menuVertLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuVertLeft.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveNode > 0 And GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 Then
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode - 1)
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Gives the active node the frequency of the node after it, which makes the segment leaving it
    ''' vertical. It applies only when a following node exists.
    ''' </summary>
    Private Sub menuVertRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuVertRight.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        If GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 AndAlso GraphBoxes(MyData.ActiveChannel).ActiveNode >= 0 AndAlso GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1 Then
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode) = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode + 1)
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Opens the node editor on the active node. The frequency and power go in and come back
    ''' through frmNodeEdit.EditNodeFrequency and EditNodePower, not through the EditNode instance.
    ''' They are clamped to the box's range before being written back.
    ''' </summary>
    Private Sub menuEditNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuEditNode.Click
        Dim btWhich As BoxTypes
        WhichBox(DistX0, DistY0, btWhich)
        If btWhich <> BoxTypes.Linear Then
            Exit Sub
        End If
        Dim EditNode As New frmNodeEdit
        If GraphBoxes(MyData.ActiveChannel).ActiveNode >= 0 And GraphBoxes(MyData.ActiveChannel).ActiveLine >= 0 Then
            frmNodeEdit.EditNodeFrequency = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode)
            frmNodeEdit.EditNodePower = GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode)
            EditNode.LoadGrid()
            EditNode.ShowDialog()
            CheckForEditNodeOverflow()
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode) = frmNodeEdit.EditNodeFrequency
            GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode) = frmNodeEdit.EditNodePower
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Clamps the edited frequency and power to the current box's axis range. A value past an edge
    ''' is moved three pixels' worth inside that edge.
    ''' </summary>
    Private Sub CheckForEditNodeOverflow()
        Dim CurrentBox As GraphBox
        Dim btWhich As BoxTypes
        CurrentBox = WhichBox(DistX0, DistY0, btWhich)
        Dim MaxHorz As Single
        Dim MinHorz As Single
        Dim MaxVert As Single
        Dim MinVert As Single
        Dim PointSizeY As Single 'divide by to get delta power to distance verticaly
        Dim PointSizeX As Single 'divide by to get delta frequerr to distance horizontaly
        ' Max and Min are taken because the box's MinX/MaxX and MinY/MaxY pairs may be stored in
        ' either order.
        MaxHorz = Math.Max(CurrentBox.MaxX, CurrentBox.MinX)
        MinHorz = Math.Min(CurrentBox.MinX, CurrentBox.MaxX)
        MaxVert = Math.Max(CurrentBox.MaxY, CurrentBox.MinY)
        MinVert = Math.Min(CurrentBox.MinY, CurrentBox.MaxY)
        ' Units per pixel on each axis. With MinY -100, MaxY 0 and a height of 200, PointSizeY is
        ' 0.5, so a power of 5 becomes 0 - 1.5 = -1.5.
        PointSizeY = (MaxVert - MinVert) / CurrentBox.Location.Height
        PointSizeX = (MaxHorz - MinHorz) / CurrentBox.Location.Width
        Dim tempFrequency As Single
        Dim tempPower As Single
        tempFrequency = frmNodeEdit.EditNodeFrequency
        tempPower = frmNodeEdit.EditNodePower
        If tempPower > MaxVert Then
            tempPower = MaxVert - 3 * PointSizeY
        End If
        If tempPower < MinVert Then
            tempPower = MinVert + 3 * PointSizeY
        End If
        frmNodeEdit.EditNodePower = tempPower
        If tempFrequency > MaxHorz Then
            tempFrequency = MaxHorz - 3 * PointSizeX
        End If
        If tempFrequency < MinHorz Then
            tempFrequency = MinHorz + 3 * PointSizeX
        End If
        frmNodeEdit.EditNodeFrequency = tempFrequency
    End Sub
#End Region

#Region " Trace Edit Form Events "
    ''' <summary>
    ''' Runs when the trace edit form closes. It frees the form and reloads the whole current file
    ''' from disk into TraceData. Limits and markers are then re-read from the reloaded data before
    ''' the redraw.
    ''' </summary>
    Private Sub OnTraceHide(ByVal sender As Object, ByVal e As System.EventArgs)

        'Trace Edit Form has been closed, releaase resource and free memory
        traceForm.Dispose()
        traceForm = Nothing
        ' The data now matches the file on disk, so the changed flag is cleared.
        bIHaveChanged = False
        FileOpen(1, CurrentFileName, OpenMode.Binary)
        ' TraceData is first filled with spaces to the file's length, so that FileGet reads
        ' exactly that many characters in binary mode.
        TraceData = Space(LOF(1))
        FileGet(1, TraceData)
        FileClose(1)
        ReadLimitValues()
        ReadMarkerValues()
        ResetMarkerAmpl()

        SetUpControl()

    End Sub

    ''' <summary>
    ''' Re-places each of the six markers, 0 through 5, at its own frequency so that its amplitude
    ''' is taken from the reloaded trace.
    ''' </summary>
    Private Sub ResetMarkerAmpl()
        SetMarker2Freq(MyData.Markers(0).Freq, 0, -1, 0)
        SetMarker2Freq(MyData.Markers(1).Freq, 1, -1, 0)
        SetMarker2Freq(MyData.Markers(2).Freq, 2, -1, 0)
        SetMarker2Freq(MyData.Markers(3).Freq, 3, -1, 0)
        SetMarker2Freq(MyData.Markers(4).Freq, 4, -1, 0)
        SetMarker2Freq(MyData.Markers(5).Freq, 5, -1, 0)

    End Sub
#End Region

#Region " Unsorted Events "
    ''' <summary>
    ''' Undoes the zoom on the first of the four boxes that contains the stored point and has a
    ''' known graph type; later boxes are not checked.
    ''' </summary>
    Private Sub menuUndoZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUndoZoom.Click
        Dim boxIndex As Integer
        For boxIndex = 0 To 3
            If (InBox(DistX0, DistY0, GraphBoxes(boxIndex).Location) And GraphBoxes(boxIndex).GraphType <> DrawModes.Unknown) Then
                UndoZoom(boxIndex)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' This toggle and the next two flip a display flag and always redraw, while the marker-number
    ''' and marker-type handlers below redraw only when bAutoRedraw is set.
    ''' </summary>
    Private Sub menuViewMarkerTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewMarkerTable.Click
        bShowMarkerTable = Not bShowMarkerTable
        SetUpControl()
    End Sub
    Private Sub menuCompressMarkerTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCompressMarkerTable.Click
        bCompressMarkerTable = Not bCompressMarkerTable
        SetUpControl()
    End Sub
    Private Sub menuMarkerSnap2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerSnap2.Click
        bSnaptoPoint = Not bSnaptoPoint
        SetUpControl()
    End Sub
    Private Sub menuMarkersNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkersNumbers.Click
        bShowMarkerNumbers = Not bShowMarkerNumbers
        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub
    Private Sub menuMarkerLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerLine.Click
        ' The marker type is saved to the registry as soon as it changes, so it persists beyond
        ' this view.
        iMarkerType = MarkerTypes.Line
        SaveMarkerType()
        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub
    Private Sub menuMarkerInverted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerInverted.Click
        iMarkerType = MarkerTypes.Triangle
        SaveMarkerType()
        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub
    ''' <summary>
    ''' Stores the marker type under the current user's registry key as 0 for a line and 1 for a
    ''' triangle. OpenSubKey opens the key for writing because of the True argument.
    ''' </summary>
    Private Sub SaveMarkerType()
        Dim regVal As Microsoft.Win32.RegistryKey
        regVal = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\AMST\CurrentApp", True)
        regVal.SetValue("Marker Type", IIf((iMarkerType = MarkerTypes.Line), 0, 1))
        regVal.Close()
    End Sub
    Private Sub menuDataDisplayDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataDisplayDialog.Click
        ShowEditDialog()
    End Sub
    Private Sub menuMousePosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMousePosition.Click
        ' The mouse-mode handlers only switch the mode that later mouse events act on; they do not
        ' redraw.
        iMouseMode = MouseModes.Position
    End Sub
    Private Sub menuMouseDistance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMouseDistance.Click
        iMouseMode = MouseModes.Distance
    End Sub
    Private Sub menuMouseZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMouseZoom.Click
        iMouseMode = MouseModes.Zoom
    End Sub
    Private Sub menuMouseDragOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMouseDragOverlay.Click
        iMouseMode = MouseModes.DragOverlay
    End Sub
    Private Sub menuMouseSmithCoords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMouseSmithCoords.Click
        ' Selects Smith coordinates for the mouse readout; the real/imaginary handler below clears
        ' the same flag.
        MyData.bSmithCoords = True
    End Sub
    Private Sub menuMouseRealImg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMouseRealImg.Click
        MyData.bSmithCoords = False
    End Sub
    ''' <summary>
    ''' The five text sizes are the ones the popup menu checks: 14, 10, 9, 8 and 7.
    ''' </summary>
    Private Sub menuText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextLargest.Click, menuTextLarger.Click, menuTextMedium.Click, menuTextSmaller.Click, menuTextSmallest.Click
        ' Any sender other than the first four falls through to size 7.
        iFontSize = If(sender Is menuTextLargest, 14, If(sender Is menuTextLarger, 10, If(sender Is menuTextMedium, 9, If(sender Is menuTextSmaller, 8, 7))))
        If bAutoRedraw Then SetUpControl()
    End Sub
    Private Sub menuUpperLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUpperLimit.Click
        ' The upper and lower limit toggles apply only to the active channel's graph box.
        GraphBoxes(MyData.ActiveChannel).bShowUpperLimit = Not GraphBoxes(MyData.ActiveChannel).bShowUpperLimit
        SetUpControl()
    End Sub
    Private Sub menuLowerLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuLowerLimit.Click
        GraphBoxes(MyData.ActiveChannel).bShowLowerLimit = Not GraphBoxes(MyData.ActiveChannel).bShowLowerLimit
        SetUpControl()
    End Sub
    ''' <summary>
    ''' A key typed while the view itself has the focus starts a typed marker position, as it
    ''' does in txtFocusShift.
    ''' </summary>
    Private Sub SMCAAView_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        SetTextEntry(e)
    End Sub
    Private Sub SMCAAView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Clearing the flag lets a later drag from another source pass the DragEnter check.
        dragInitiator = False
    End Sub
    ''' <summary>
    ''' The bitmap is made at the control's size, so it is rebuilt at the new size and redrawn.
    ''' Before Load there is no bitmap yet and Load makes it. The flag keeps the mouse release
    ''' that ends a resize from zooming; MouseUp and MouseClick clear it.
    ''' </summary>
    Private Sub SMCAAView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If ctlBitmap Is Nothing Then Exit Sub
        IsResizing = True
        SetUpControl()
        Invalidate()
    End Sub
    Private Sub SMCAAView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' A drag started in this view is not dropped back on it.
        If Not dragInitiator And (e.Data.GetDataPresent(DataFormats.Text) Or e.Data.GetDataPresent(DataFormats.FileDrop)) Then e.Effect = DragDropEffects.Copy
    End Sub
    ''' <summary>
    ''' A measurement file dropped on the view, from another view in drag overlay mode or from
    ''' the file manager, goes into the first free overlay slot when it has the same graph type
    ''' and range as this measurement.
    ''' </summary>
    Private Sub SMCAAView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim sFile As String
        Dim bMatch As Boolean = False
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' For a file drop, only the first file is used.
            sFile = CType(e.Data.GetData(DataFormats.FileDrop), String())(0)
        Else
            sFile = CStr(e.Data.GetData(DataFormats.Text))
        End If
        ' An exception during matching leaves bMatch False, so the file is reported as a mismatch
        ' rather than failing the drop.
        Try
            If IsRaptor Then
                bMatch = FileTypeMatchRaptor(raptorAdapter, sFile)
            Else
                bMatch = FileTypeMatch(MyData.iDrawComplexMode, TraceData, sFile)
            End If
        Catch ex As Exception

        End Try
        If Not bMatch Then
            ' The message appears only when bShowMessages is set; otherwise the drop is ignored
            ' silently.
            If bShowMessages Then MsgBox("Cannot overlay the selected file." & vbCrLf & "The measurement modes or measurement ranges do not match.", MsgBoxStyle.Information, "Overlay Failed")
            Exit Sub
        End If
        For i As Integer = 0 To OverlayUBound
            ' A slot counts as free when its name is not greater than a single space, which is
            ' true for both "" and Nothing in VB string comparison. If no slot is free, nothing
            ' happens.
            If Not Overlays(i).Name > " " Then
                Overlays(i).Name = sFile
                ' HaveData is cleared so the slot is marked as having no data yet, with only the
                ' file name and show flag set here.
                Overlays(i).HaveData = False
                Overlays(i).bShowOverlay = True
                SetUpControl()
                Exit For
            End If
        Next
    End Sub
#End Region

End Class
