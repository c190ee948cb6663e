' Places measurement markers on a sampled trace and draws the marker table under the top plot.
' SetMarker2Freq is the placement step: it clamps a requested frequency or distance to the trace,
' finds the samples on either side of it, and then either snaps to one sample or interpolates a
' fractional point and amplitude. ComputeRaptorSmithMarkerAmplitude reads a marker's fractional
' point back and interpolates S11, optionally turning it into impedance through RItoImpXY.
' DrawMarkerTable recomputes every shown marker's amplitude, writes it back into MyData, and
' records the checkbox rectangles. ReadMarkerValues restores markers from TraceData, toggling
' MyData.bDeltaActive so SetMarker2Freq fills the delta set. Comparing AppVersion with
' MarkerAppVersionCutoff chooses between the flat Markers/DeltaMarkers arrays and the per-channel
' MarkerList layout throughout.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Xml.Serialization

Partial Public Class SMCAAView
  Inherits UserControl

  'New Global that should be updated with each new marker execution model.

  Private f As Integer

  ''' <summary>
  ''' Its Text is passed as the unit string when a typed marker entry is converted back from display
  ''' units.
  ''' </summary>
  Friend WithEvents lblUnits As Label

#Region "SetMarkers"
  ''' <summary>
  ''' Value is in trace units (frequency, or distance in the newer layout's modes 11 and 12). The
  ''' search indexes MyData.Freq or MyData.Distance up to UBound(YData), so those arrays must be
  ''' ascending and at least as long as YData, with no two adjacent samples equal.
  ''' </summary>
  Private Sub SetMarker2Freq(ByVal Value As Single, ByVal nMarker As Integer, Optional ByVal iMode As Integer = -1, Optional ByVal whichBox As Integer = 0)
    'Set this marker with the directing of a value.
    Dim tMarker As MarkerDef
    Dim Index As Integer
    Dim x As Single
    Dim y As Single
    ' Interpolation fraction between the two bracketing samples, from 0 to 1. This local hides the
    ' class-level f.
    Dim f As Single
    Dim tBox As GraphBox = GraphBoxes(whichBox)

    With tBox
      'update plot display values
      If iMode = -1 Then iMode = MyData.iDrawComplexMode

      ' The older layout takes Y from S21 for two-port modes when S21 data is valid, and from S11
      ' otherwise. The newer layout always loads S11.
      If (AppVersion < MarkerAppVersionCutoff) Then
        If Is2Port(iMode) And MyData.S21Valid Then
          LoadYData(iMode, MyData.S21Real, MyData.S21Img, .YData, .ZData, tBox, AppVersion)
        Else
          LoadYData(iMode, MyData.S11Real, MyData.S11Img, .YData, .ZData, tBox, AppVersion)
        End If
      Else
        LoadYData(iMode, MyData.S11Real, MyData.S11Img, .YData, GraphBoxes(whichBox).ZData, tBox, AppVersion)
        GraphBoxes(whichBox) = tBox
      End If

      ' The older layout keeps one flat set of markers. The newer one keeps a set per graph box in
      ' MarkerList, chosen by whichBox.
      If AppVersion < MarkerAppVersionCutoff Then
        If MyData.bDeltaActive Then
          tMarker = MyData.DeltaMarkers(nMarker)
        Else
          'If Snapped previously then value became the freq, no longer the index which is required.
          If markerEntryKeypress Then
            ' A typed entry arrives in scaled display units, so it is converted back once and the
            ' flag is cleared. This happens only on the reference-marker path.
            Value = ConvertBackTextEntryScaleFreq(Value, MyData.iDrawComplexMode, lblUnits.Text, 3)
            markerEntryKeypress = False
          End If
          tMarker = MyData.Markers(nMarker)
        End If
      Else
        If MyData.bDeltaActive Then
          tMarker = MyData.MarkerList(whichBox).DeltaMarkers(nMarker)
        Else
          'If Snapped previously then value became the freq, no longer the index which is required.
          If markerEntryKeypress Then
            Value = ConvertBackTextEntryScaleFreq(Value, MyData.iDrawComplexMode, lblUnits.Text, 3)
            markerEntryKeypress = False
          End If
          tMarker = MyData.MarkerList(whichBox).Markers(nMarker)
        End If
      End If

      'Find the nearest index to the desired value
      If (AppVersion < MarkerAppVersionCutoff) Or (iMode <> 11 And iMode <> 12) Then
        'Freq related code
        'Find next data point
        If Value < MyData.Freq(0) Then Value = MyData.Freq(0)
        ' With the line above, this clamps Value into [first, last] frequency, so a marker never
        ' lands off the trace. For example, Freq 1–3 GHz and Value 5 GHz gives 3 GHz.
        If Value > MyData.Freq(UBound(MyData.Freq)) Then Value = MyData.Freq(UBound(MyData.Freq))

        ' Starting at 1 keeps Index-1 valid. The loop stops at the first sample above Value. For
        ' Freq {100,200,300} and Value 250, Index is 2. If no sample exceeds Value (Value equals
        ' the last one), Index ends at UBound+1.
        For Index = 1 To UBound(.YData)
          If Value < MyData.Freq(Index) Then Exit For
        Next Index

        If bSnaptoPoint Then
          ' Index past the end only happens when Value equals the last frequency, so the marker
          ' takes the last point.
          If Index > UBound(MyData.Freq) Then
            Index = UBound(MyData.Freq)    'The Last point in the trace
          ElseIf Math.Abs(MyData.Freq(Index - 1) - Value) < Math.Abs(MyData.Freq(Index) - Value) Then
            ' The lower neighbour wins only when it is strictly closer, so ties go to the upper
            ' sample. For Freq {100,200,300} and Value 140, Index 1 becomes 0 because 40 < 60.
            Index = Index - 1
          End If
          ' In snap mode Point is always a whole sample index, and Power is that sample's Y value.
          tMarker.Point = Index 'Nearest point to the selected freq
          tMarker.Freq = MyData.Freq(Index)
          tMarker.Power = .YData(Index)   'YValue of nearest point...
        Else        'Use freq
          'Note that Index now points to the freq just higher than the selected kval
          'First protect against excessive high value
          If Index > UBound(MyData.Freq) Then
            ' This is Value at the last frequency, so there is nothing to interpolate toward.
            tMarker.Point = Index - 1
            tMarker.Freq = MyData.Freq(Index - 1)
            tMarker.Power = .YData(Index - 1)
          Else
            ' For Value 250 between 200 and 300, f = 0.5. That gives Point 1.5, and Power halfway
            ' between YData(1) and YData(2).
            f = (Value - MyData.Freq(Index - 1)) / (MyData.Freq(Index) - MyData.Freq(Index - 1))
            ' The fractional Point is later split with Floor/Ceiling by
            ' ComputeRaptorSmithMarkerAmplitude.
            tMarker.Point = (Index - 1) + f
            tMarker.Freq = Value
            tMarker.Power = .YData(Index - 1) + f * (.YData(Index) - .YData(Index - 1))
          End If
        End If
      Else
        'Distance related code
        'Find next data point
        If Value < MyData.Distance(0) Then Value = MyData.Distance(0)
        ' The distance branch mirrors the frequency branch step for step, but searches
        ' MyData.Distance.
        If Value > MyData.Distance(UBound(MyData.Distance)) Then Value = MyData.Distance(UBound(MyData.Distance))

        For Index = 1 To UBound(.YData)
          If Value < MyData.Distance(Index) Then Exit For
        Next Index

        If bSnaptoPoint Then
          If Index > UBound(MyData.Distance) Then
            Index = UBound(MyData.Distance)    'The Last point in the trace
          ElseIf Math.Abs(MyData.Distance(Index - 1) - Value) < Math.Abs(MyData.Distance(Index) - Value) Then
            Index = Index - 1
          End If
          tMarker.Point = Index 'Nearest point to the selected distance
          ' In this branch Freq holds a distance, and the table prints it under the Ref Dist and
          ' Delta Dist headings.
          tMarker.Freq = MyData.Distance(Index)   'Setting freq with the distance for the index.
          tMarker.Power = .YData(Index)   'YValue of nearest point...
        Else        'Use distance
          'Note that Index now points to the distance just higher than the selected kval
          'First protect against excessive high value
          If Index > UBound(MyData.Distance) Then
            tMarker.Point = Index - 1
            tMarker.Freq = MyData.Distance(Index - 1)
            tMarker.Power = .YData(Index - 1)
          Else
            ' This is the same linear interpolation as the frequency case, done on distances.
            f = (Value - MyData.Distance(Index - 1)) / (MyData.Distance(Index) - MyData.Distance(Index - 1))
            tMarker.Point = (Index - 1) + f
            tMarker.Freq = Value
            tMarker.Power = .YData(Index - 1) + f * (.YData(Index) - .YData(Index - 1))
          End If
        End If
      End If


      ' In both layouts the result is written to the flat MyData.Markers or DeltaMarkers array.
      If MyData.bDeltaActive Then
        MyData.DeltaMarkers(nMarker) = tMarker
      Else
        MyData.Markers(nMarker) = tMarker
      End If
      ' This runs whichever set was just moved, so moving a reference marker also refreshes its
      ' delta. Point is rounded to a whole sample, and the range check skips points that do not
      ' fall on YData.
      Index = MyData.DeltaMarkers(nMarker).Point
      If Index >= 0 And Index <= UBound(.YData) Then
        ' Delta power is that sample's Y value minus the reference marker's Power. For example,
        ' -12 against a reference of -10 gives -2.
        MyData.DeltaMarkers(nMarker).Power = .YData(Index) - MyData.Markers(nMarker).Power    'change this value to delta from ref
      End If
    End With
  End Sub


  ''' <summary>
  ''' Converts a reflection coefficient r to impedance as impedence·(1+r)/(1−r). For example, with a
  ''' reference of 50, r = 0 gives 50 + 0i and r = 0.5 gives 150 + 0i.
  ''' </summary>
  Private Sub RItoImpXY(ByVal real As Double, ByVal imag As Double, ByRef x As Double, ByRef y As Double, impedence As Double)
    'This is a straight calculation of x = (1+r)/(1-r)
    'but an input of real or imaginary infinity will cause an exception to be thrown
    Dim RP1 As Double = 1.0 + real
    Dim XP1 As Double = imag
    Dim RM1 As Double = 1.0 - real
    Dim XM1 As Double = -imag

    'complex divide
    x = (RP1 * RM1 + XP1 * XM1) / (RM1 * RM1 + XM1 * XM1)
    ' Standard complex division: (a+bi)/(c+di) = ((ac+bd) + (bc−ad)i)/(c²+d²), with a = RP1, b =
    ' XP1, c = RM1 and d = XM1.
    y = (XP1 * RM1 - RP1 * XM1) / (RM1 * RM1 + XM1 * XM1)
    'get impedance value
    x = impedence * x - 0 * y
    ' The zero terms drop out, so x and y are each just multiplied by the reference impedance.
    y = 0 * x + impedence * y
  End Sub

  ''' <summary>
  ''' Returns a marker's impedance. For a delta marker it subtracts reference marker 0's impedance,
  ''' so a delta at 60+10i against a reference at 50+0i gives 10+10i.
  ''' </summary>
  Private Function GetSmithChartAmplValue(ByVal markerIndex As Integer, ByVal isDelta As Boolean) As System.Numerics.Complex
    Dim x1 As Double
    Dim y1 As Double
    ComputeRaptorSmithMarkerAmplitude(markerIndex, isDelta, x1, y1, True)

    'Always subtract point at marker[0] if a delta
    Dim x0 As Double
    Dim y0 As Double
    If isDelta Then
      ComputeRaptorSmithMarkerAmplitude(0, False, x0, y0, True)
      x1 -= x0
      y1 -= y0
    End If

    Return New System.Numerics.Complex(x1, y1)
  End Function

  ''' <summary>
  ''' Unlike GetSmithChartAmplValue, this returns the raw interpolated reflection (no impedance
  ''' transform). Delta-ness comes from the active channel's DeltaState.
  ''' </summary>
  Private Function GetSmithChartAmplDisplayValue(ByVal markerIndex As Integer) As System.Numerics.Complex
    Dim x0 As Double
    Dim y0 As Double
    Dim isDelta As Boolean = IsDeltaMarker(markerIndex)
    ComputeRaptorSmithMarkerAmplitude(markerIndex, isDelta, x0, y0, False)
    Return New System.Numerics.Complex(x0, y0)
  End Function

  ''' <summary>
  ''' Interpolates S11 at the marker's Freq between the samples just below and above its fractional
  ''' Point. The result goes to outX/outY either as real/imaginary reflection or, when
  ''' RIToImpTransform is set, as impedance.
  ''' </summary>
  Private Sub ComputeRaptorSmithMarkerAmplitude(ByVal markerIndex As Integer, ByVal isDelta As Boolean, ByRef outX As Double, ByRef outY As Double, ByVal RIToImpTransform As Boolean)
    Dim leftPoint As Integer
    Dim rightPoint As Integer
    Dim markerFreq As Double
    ' Find both points.
    If isDelta Then
      ' For Point 2.5, leftPoint is 2 and rightPoint is 3.
      leftPoint = CInt(Math.Floor(MyData.DeltaMarkers(markerIndex).Point))
      rightPoint = CInt(Math.Ceiling(MyData.DeltaMarkers(markerIndex).Point))
      markerFreq = MyData.DeltaMarkers(markerIndex).Freq
    Else
      leftPoint = CInt(Math.Floor(MyData.Markers(markerIndex).Point))
      rightPoint = CInt(Math.Ceiling(MyData.Markers(markerIndex).Point))
      markerFreq = MyData.Markers(markerIndex).Freq
    End If
    'If both points are identical, then needs to move some.
    If leftPoint = rightPoint Then
      ' A whole-number Point gives equal bounds, so the pair is widened to the next sample, or to
      ' the previous one at the last display point. This keeps the frequency difference below
      ' non-zero.
      If leftPoint < raptorAdapter.TraceDisplayPointCount - 1 Then
        rightPoint = leftPoint + 1
      Else
        rightPoint = leftPoint
        leftPoint = leftPoint - 1
      End If
    End If

    Dim leftFreq As Double = MyData.Freq(leftPoint)
    Dim rightFreq As Double = MyData.Freq(rightPoint)
    ' The weight comes from frequency rather than from Point's fraction. For a snapped marker at
    ' the last point, factor is (f3−f2)/(f3−f2) = 1, which yields sample 3 exactly.
    Dim factor As Double = (markerFreq - leftFreq) / (rightFreq - leftFreq)
    Dim realLeft As Double = MyData.S11Real(leftPoint)
    Dim realRight As Double = MyData.S11Real(rightPoint)
    Dim imgLeft As Double = MyData.S11Img(leftPoint)
    Dim imgRight As Double = MyData.S11Img(rightPoint)
    Dim realVal As Double = realLeft + (realRight - realLeft) * factor
    Dim imgVal As Double = imgLeft + (imgRight - imgLeft) * factor
    ' The impedance transform uses raptorAdapter.ReferenceImpedance as the scale.
    If RIToImpTransform Then
      RItoImpXY(realVal, imgVal, outX, outY, raptorAdapter.ReferenceImpedance)
    Else
      outX = realVal
      outY = imgVal
    End If
  End Sub

  Private Function IsDeltaMarker(ByVal markerIndex As Integer) As Boolean
    ' Reads the newer MarkerList layout for the active channel only.
    Return MyData.MarkerList(MyData.ActiveChannel).DeltaState(markerIndex).IsOn
  End Function

#End Region

#Region "Top Plot Display Code"
  ''' <summary>
  ''' Draws the marker table into ctlGraphics. Along the way it writes each marker's displayed Power
  ''' back into MyData, fills VisibleMarkerRows, and stores checkbox rectangles on the markers. It
  ''' returns a vertical offset derived from the table height.
  ''' </summary>
  Private Function DrawMarkerTable(ByRef gBox As GraphBox) As Integer
    ' The fonts, brushes and pen are created on each call and disposed after the rows are drawn.
    Dim FontScale As Single = GetFontScale()
    Dim TextFont As New Font("Arial", FontScale)
    Dim TextFontB As New Font("Arial", FontScale, FontStyle.Bold)
    Dim CurrentFont As Font
    Dim ForeBrush As New SolidBrush(cTableFore)
    Dim BackBrush As New SolidBrush(cTableBack)
    Dim BoxPen As New Pen(cTableFore, 3)
    Dim Index As Short
    Dim BoxLeft As Integer
    Dim sVal As String
    Dim StartRow As Integer = 0
    Dim RowHeight As Integer
    Dim RowSpacing As Integer
    Dim TempSize As SizeF
    Dim CellHeight As Integer
    Dim bIsMarked As Boolean
    Dim bIsDeltaMarked As Boolean
    Dim TableWidth As Integer
    Dim tempStore As Double
    Dim TableTop As Integer
    Dim TableBot As Integer
    Dim TableHeight As Integer
    Dim TableHeightRows As Integer
    Dim RowField As Integer
    Dim FirstLine As Integer
    Dim MarkRowsLimiter As Double
    Dim PowerVal As Single
    Dim tVal As Double
    Dim unitSuffix As String

    'Get the minimum row height for the table
    TempSize = ctlGraphics.MeasureString("H", TextFont)
    ' CellHeight, the text height of "H", is the checkbox height. RowHeight, the width of "H", is
    ' the checkbox width.
    CellHeight = TempSize.Height
    TempSize = ctlGraphics.MeasureString("H", TextFont)
    RowHeight = TempSize.Width
    TempSize = ctlGraphics.MeasureString("Hy", TextFont)
    ' The row pitch is the height of "Hy" (including its descender) plus 6 px of padding.
    RowSpacing = TempSize.Height + 6
    BoxLeft = 4
    TableWidth = MyTarget.Width - 2 * BoxLeft - 4

    'Find the number of rows of markers active and clip to 8 Max
    'Start row should always start at first row active or inactive.
    bIsMarked = False
    ' The scan finds the highest marker index with a reference or delta marker on. In the older
    ' layout only the reference flag is tested here.
    bIsDeltaMarked = False
    iMarkerRows = 0
    For Index = 0 To MarkerUbound
      If AppVersion < MarkerAppVersionCutoff Then
        bIsMarked = (MyData.Markers(Index).State And MKR_FLAG_ON_OFF) > 0
      Else
        bIsMarked = MyData.MarkerList(MyData.ActiveChannel).State(Index).IsOn
        bIsDeltaMarked = MyData.MarkerList(MyData.ActiveChannel).DeltaState(Index).IsOn
      End If
      If bIsMarked Or bIsDeltaMarked Then iMarkerRows = Index + 1
    Next
    ' One row is added beyond the last active marker. With markers 0 and 2 on, rows 0–3 are drawn;
    ' with none on, a single row is drawn.
    iMarkerRows += 1

    If iMarkerRows > 8 Then iMarkerRows = 8

    MarkRowsLimiter = 6
    ' Only a single-box layout with more than 6 rows reserves the smaller 4-row allowance.
    If iMarkerRows > 6 And BoxCount = 1 Then MarkRowsLimiter = 4

    'Use up to MAX_DISP_ROWS of the marker table.
    TableHeightRows = CInt(MyTarget.Height - (MarkRowsLimiter * RowSpacing) - 2)   'To adjust the height
    TableBot = MyTarget.Height - TableHeightRows - 2 + RowSpacing

    'Get the nearest number of rows that will fit into the table
    TableTop = (MyTarget.Height - (iMarkerRows * RowSpacing)) - 2
    ' TableHeight works out to (iMarkerRows + 1) × RowSpacing, covering the rows plus the header.
    ' With 4 rows at 20 px that is 100 px.
    TableHeight = MyTarget.Height - TableTop - 2 + RowSpacing

    'Figure out the field split
    RowField = CInt(TableWidth / 5)

    ' The unit suffix comes from the graph type and is appended to amplitude values, except for
    ' VSWR.
    unitSuffix = YUnits(gBox.GraphType)
    If Not (AppVersion < MarkerAppVersionCutoff) Then
      If gBox.isActiveMeasurement = False Then
        ' An inactive box draws nothing but returns the same offset as the drawing path.
        Return CInt((TableBot - TableHeight) / 2)
      End If
    End If

    ' These record the on-screen position of the frequency and delta columns before any print
    ' shift is applied to TableTop.
    MFreqTop = TableTop - 3
    MFreqLeft = BoxLeft + RowField
    MDeltaLeft = BoxLeft + 3 * RowField
    MFreqRH = RowSpacing
    MFreqWidth = RowField

    'Draw the base table
    If iPreviewMode = drPrevType.drPrint Then TableTop = TableTop - ((PrintTableRows - 1) * RowSpacing + 8)
    ' When drPrint is the preview mode, the table is lifted by (PrintTableRows − 1) rows plus 8
    ' px.
    FirstLine = TableTop - RowSpacing - 1
    ctlGraphics.FillRectangle(BackBrush, BoxLeft, FirstLine, TableWidth, TableHeight)
    ctlGraphics.FillRectangle(BackBrush, BoxLeft, FirstLine, TableWidth, TableHeight)
    ' The border is drawn 2 px shorter than the fill.
    ctlGraphics.DrawRectangle(BoxPen, BoxLeft + 1, FirstLine, TableWidth, TableHeight - 2)
    FirstLine = TableTop - RowSpacing + 2
    ' PrintOnControl centres text on x, so each column position is a centre in fifths of the
    ' width. The ordinary layout is Mkr 0.2, Ref box 0.5, Delta box 0.8, Ref Freq 1.5, Ref Amp
    ' 2.5, Delta Freq 3.5 and Delta Amp 4.5. Distance modes squeeze these to leave room for the
    ' time columns.
    PrintOnControl("Mkr", TextFont, ForeBrush, CInt(BoxLeft + 0.2 * RowField), FirstLine)
    PrintOnControl("Ref", TextFont, ForeBrush, CInt(BoxLeft + 0.5 * RowField), FirstLine)
    PrintOnControl("Delta", TextFont, ForeBrush, CInt(BoxLeft + 0.8 * RowField), FirstLine)
    If gBox.GraphType <> DrawModes.DistRL And gBox.GraphType <> DrawModes.DistSWR Then
      PrintOnControl("Ref Freq", TextFont, ForeBrush, CInt(BoxLeft + 1.5 * RowField), FirstLine)
    Else
      If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
        PrintOnControl("Ref Dist", TextFont, ForeBrush, CInt(BoxLeft + 1.3 * RowField), FirstLine)
      Else
        PrintOnControl("Ref Dist", TextFont, ForeBrush, CInt(BoxLeft + 1.5 * RowField), FirstLine)
      End If
    End If
    If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
      PrintOnControl("Ref Amp", TextFont, ForeBrush, CInt(BoxLeft + 1.8 * RowField), FirstLine)
    Else
      PrintOnControl("Ref Amp", TextFont, ForeBrush, CInt(BoxLeft + 2.5 * RowField), FirstLine)
    End If

    If gBox.GraphType <> DrawModes.DistRL And gBox.GraphType <> DrawModes.DistSWR Then
      PrintOnControl("Delta Freq", TextFont, ForeBrush, CInt(BoxLeft + 3.5 * RowField), FirstLine)
    Else
      If gBox.GraphType = DrawModes.DistRL OrElse gBox.GraphType = DrawModes.DistSWR Then  'Different table layout for RL and SWR
        PrintOnControl("Delta Dist", TextFont, ForeBrush, CInt(BoxLeft + 2.3 * RowField), FirstLine)
      Else
        PrintOnControl("Delta Dist", TextFont, ForeBrush, CInt(BoxLeft + 3.5 * RowField), FirstLine)
      End If
    End If
    If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
      PrintOnControl("Delta Amp", TextFont, ForeBrush, CInt(BoxLeft + 3 * RowField), FirstLine)
    Else
      PrintOnControl("Delta Amp", TextFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
    End If

    ' Only the distance modes have the two time columns, at 3.8 and 4.5.
    If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
      PrintOnControl("Ref Time", TextFont, ForeBrush, CInt(BoxLeft + 3.8 * RowField), FirstLine)
      PrintOnControl("Delta Time", TextFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
    End If

    'Draw the rows
    BoxPen.Width = 2
    ' Flags are re-read per row because the scan above stopped at the row count.
    For Index = 0 To iMarkerRows - 1

      'Draw frame and marker values
      If AppVersion < MarkerAppVersionCutoff Then
        bIsMarked = (MyData.Markers(Index).State And MKR_FLAG_ON_OFF) > 0
      Else
        bIsMarked = MyData.MarkerList(MyData.ActiveChannel).State(Index).IsOn
      End If
      If AppVersion < MarkerAppVersionCutoff Then
        bIsDeltaMarked = (MyData.DeltaMarkers(Index).State And MKR_FLAG_ON_OFF) > 0
      Else
        bIsDeltaMarked = MyData.MarkerList(MyData.ActiveChannel).DeltaState(Index).IsOn
      End If

      '	If marker is on draw the row  or if only True Z is to be displayed
      If (Not bCompressMarkerTable) Or (bIsMarked Or bIsDeltaMarked) Then
        'prepare for compression if it happens, create an index into the true rows
        VisibleMarkerRows(StartRow) = Index
        ' The y position comes from StartRow, not Index, so a compressed table has no gaps.
        ' VisibleMarkerRows maps each drawn row back to its marker.
        FirstLine = (StartRow * RowSpacing) + 1 + TableTop
        If Index = MyData.ActiveMarker Then
          ForeBrush.Color = cTableHilite
        Else
          ForeBrush.Color = cTableFore
        End If
        ctlGraphics.DrawLine(BoxPen, BoxLeft + 6, FirstLine - 4, BoxLeft + TableWidth - 8, FirstLine - 4)

        BoxPen.Width = 2
        ' Marker numbers are shown 1-based.
        sVal = Format(Index + 1, "")
        PrintOnControl(sVal, TextFont, ForeBrush, CInt(BoxLeft + 0.2 * RowField), FirstLine)

        ' Draw the checkbox

        DrawMarkerCheckBox(BoxPen, MyData.Markers(Index), BoxLeft + CInt((0.5 * RowField) - (RowHeight / 2)), FirstLine - 1, RowHeight, CellHeight)

        ' Marker 0 gets no delta box because every delta is measured against marker 0 below.
        If Index > 0 Then
          DrawMarkerCheckBox(BoxPen, MyData.DeltaMarkers(Index), BoxLeft + CInt((0.8 * RowField) - (RowHeight / 2)), FirstLine - 1, RowHeight, CellHeight)
        End If
        CurrentFont = TextFont

        If bIsMarked Then     'If marker is on draw fill rectangles and values.
          ctlGraphics.FillRectangle(ForeBrush, BoxLeft + CInt(0.5 * RowField - ((RowHeight - 4) / 2)), FirstLine + 1, RowHeight - 4, CellHeight - 4)
          ' Bold marks the active marker only while reference editing is active, not delta
          ' editing.
          If Index = MyData.ActiveMarker And Not MyData.bDeltaActive Then CurrentFont = TextFontB

          If gBox.GraphType = DrawModes.DistRL OrElse gBox.GraphType = DrawModes.DistSWR Then
            PrintOnControl(ScaleFreq(CSng(MyData.Markers(Index).Freq), gBox.GraphType, 3), CurrentFont, ForeBrush, (BoxLeft + 1.3 * RowField), FirstLine)
          Else
            PrintOnControl(ScaleFreq(CSng(MyData.Markers(Index).Freq), gBox.GraphType, 3), CurrentFont, ForeBrush, (BoxLeft + 1.5 * RowField), FirstLine)
          End If

          ' A stored Power of 9999 is shown as "- -" instead of a value.
          If MyData.Markers(Index).Power = 9999 Then
            PrintOnControl("- -", TextFont, ForeBrush, (BoxLeft + 2.5 * RowField), FirstLine)
          Else
            If gBox.GraphType = DrawModes.Smith Then
              Dim xVal As Double, yVal As Double
              ' Smith rows show the interpolated impedance as a complex pair.
              ComputeRaptorSmithMarkerAmplitude(Index, False, xVal, yVal, True)
              sVal = "(" & xVal.ToString("#.00") & ", " & yVal.ToString("#0.00") & "i)"
            Else
              ' The amplitude is recomputed from the trace at the marker frequency, then rounded
              ' in two half-to-even steps: to 3 decimals, then to 2.
              PowerVal = GetYValue(gBox, MyData.Markers(Index).Freq, bSnaptoPoint)
              PowerVal = Math.Round(PowerVal, 3, MidpointRounding.ToEven)
              PowerVal = Math.Round(PowerVal, 2, MidpointRounding.ToEven)
              sVal = PowerVal.ToString("#0.00") & unitSuffix
              ' VSWR is shown without a unit suffix.
              If gBox.GraphType <> DrawModes.VSWR Then
                sVal = PowerVal.ToString("#0.00") & unitSuffix
              Else
                sVal = PowerVal.ToString("#0.00")
              End If
              ' Storing the rounded value makes MyData.Markers(Index).Power match the table, and
              ' SetMarker2Freq's delta calculation reads it.
              MyData.Markers(Index).Power = PowerVal
            End If

            If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 1.8 * RowField), FirstLine)
            Else
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 2.5 * RowField), FirstLine)
            End If

            If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
              ' The distance is turned into a delay shown in ns.
              tVal = FindTimeMarkerDelay(MyData.Markers(Index).Freq)
              sVal = tVal.ToString & " ns"
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 3.8 * RowField), FirstLine)
            End If

          End If
        Else      'If marker is off, draw the value
          ' A row whose reference marker is off shows "- -" in every reference value column.
          If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 1.3 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 1.8 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 3.8 * RowField), FirstLine)
          Else
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 1.5 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 2.5 * RowField), FirstLine)
          End If
        End If

        CurrentFont = TextFont
        If bIsDeltaMarked Then
          ctlGraphics.FillRectangle(ForeBrush, BoxLeft + CInt(0.8 * RowField - ((RowHeight - 4) / 2)), FirstLine + 1, RowHeight - 4, CellHeight - 4)
          If Index = MyData.ActiveMarker And MyData.bDeltaActive Then CurrentFont = TextFontB
          Dim referenceValue As Double
          ' The reference value is taken without snapping, at marker 0's frequency.
          referenceValue = GetYValue(gBox, MyData.Markers(0).Freq, False)

          ' The delta column shows the offset from marker 0. For marker 0 at 1.0 GHz and a delta
          ' at 1.2 GHz, it shows 0.2 GHz.
          sVal = ScaleFreq(CSng(MyData.DeltaMarkers(Index).Freq - MyData.Markers(0).Freq), gBox.GraphType, 4)
          If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
            PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 2.3 * RowField), FirstLine)
          Else
            PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 3.5 * RowField), FirstLine)
          End If

          If MyData.DeltaMarkers(Index).Power = 9999 Then
            PrintOnControl("- -", CurrentFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
          Else
            If gBox.GraphType = DrawModes.Smith Then
              'Get the value at the delta point and subtract the reference point value
              Dim delX As Double, delY As Double
              Dim refX As Double, refY As Double

              ' The Smith delta is the delta marker's impedance minus marker 0's impedance, as in
              ' GetSmithChartAmplValue.
              ComputeRaptorSmithMarkerAmplitude(Index, True, delX, delY, True)
              ComputeRaptorSmithMarkerAmplitude(0, False, refX, refY, True)

              sVal = "(" & (delX - refX).ToString("#.0000") & ", " & (delY - refY).ToString("#0.00") & "i)"
            Else
              PowerVal = GetYValue(gBox, MyData.DeltaMarkers(Index).Freq, bSnaptoPoint)
              ' For delta Y -12 against reference -10, the stored and printed value is -2.
              PowerVal = CSng(PowerVal - referenceValue)
              MyData.DeltaMarkers(Index).Power = PowerVal
              sVal = Format(PowerVal, "#0.0000") & unitSuffix
            End If

            If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 3 * RowField), FirstLine)
            Else
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
            End If

            If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
              ' The delay comes from the distance between the delta marker and marker 0.
              tVal = FindTimeMarkerDelay(MyData.DeltaMarkers(Index).Freq - MyData.Markers(0).Freq)
              sVal = tVal.ToString & " ns"
              PrintOnControl(sVal, CurrentFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
            End If
          End If
        Else
          If (gBox.GraphType = DrawModes.DistRL) OrElse (gBox.GraphType = DrawModes.DistSWR) Then
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 2.3 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 3 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
          Else
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 3.5 * RowField), FirstLine)
            PrintOnControl("- -", TextFont, ForeBrush, CInt(BoxLeft + 4.5 * RowField), FirstLine)
          End If
        End If
        BoxPen.Width = 1
        ' StartRow advances only for drawn rows, which keeps compressed rows contiguous.
        StartRow += 1
      End If
    Next

    TextFont.Dispose()
    TextFontB.Dispose()
    ForeBrush.Dispose()
    BackBrush.Dispose()
    BoxPen.Dispose()

    ' This equals (MarkRowsLimiter − iMarkerRows) × RowSpacing / 2. With a limiter of 6, 4 rows
    ' and 20 px spacing, the offset is 20.
    Return CInt((TableBot - TableHeight) / 2)   'Set vertical offset.
  End Function

  ''' <summary>
  ''' Converts a distance in the current units into a delay in ns, distance / (rVal(velocity) × c) ×
  ''' 1e9, rounded to 2 decimals. It also updates the class-level DistUnits.
  ''' </summary>
  Private Function FindTimeMarkerDelay(fDisplayValue As Double) As Double
    ' Define constants: speed of light in feet/second and meters/second
    Const MetersPerSecToFeetPerSec As Double = 983571056.0    'Feet/sec
    Const SpeedOfLight As Double = 299792458                 'Meters/sec

    ' Retrieve distance unit and propagation velocity
    DistUnits = raptorAdapter.DistanceUnits
    Dim propVelConverted As Double
    Dim propVelPercent As Double = raptorAdapter.PropagationVelocity
    If DistUnits = DistanceUnits.Meters Then      'Meters Case
      ' For example, 3 m with a velocity factor of 0.66 gives 3 / (0.66 × 299792458) × 1e9 ≈ 15.16
      ' ns.
      propVelConverted = Math.Round(((fDisplayValue / (rVal(propVelPercent) * SpeedOfLight)) * 1000000000), 2)     'Converted to Ns
    Else    'Feet case
      ' For units other than meters, the speed of light in feet per second keeps the result in ns.
      propVelConverted = Math.Round(((fDisplayValue / (rVal(propVelPercent) * MetersPerSecToFeetPerSec)) * 1000000000), 2)     'Converted to Ns
    End If
    Return propVelConverted
  End Function

  'Print out the table text below the top trace
  Private Sub PrintOnControl(ByVal t As String, ByVal textfont As Font, ByVal textBrush As SolidBrush, ByVal x As Integer, ByVal y As Integer)
    ' The string's measured width is used to centre it horizontally on x, with y as its top.
    Dim strLen As Integer
    strLen = CInt(ctlGraphics.MeasureString(t, textfont).Width)
    ctlGraphics.DrawString(t, textfont, textBrush, CSng(x - strLen / 2), CSng(y))
  End Sub

  'For the rows, draw the checkbox for marked.
  Private Sub DrawMarkerCheckBox(ByVal BoxPen As Pen, ByRef Marker As MarkerDef, ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer)

    ' Marker is ByRef, so the array element passed in keeps these checkbox bounds after drawing.
    Marker.ChkBox.Left = Left
    Marker.ChkBox.Top = Top
    Marker.ChkBox.Width = Width
    Marker.ChkBox.Height = Height
    'Draw a rectangle in the center of the field
    ctlGraphics.DrawRectangle(BoxPen, Left, Top, Width, Height)

  End Sub

  Private Sub ReadMarkerValues()
    Dim x, f As Single
    Dim Temp As String
    Dim Count As Short
    Dim factor As Integer = 1
    Dim pVal As Single

    ' Distance modes pass 1000000 as the scale argument to ExtractParameter when reading marker
    ' positions.
    If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then factor = 1000000      'Change factor to millionth

    ' When IsRaptor is set, visibility comes from raptorAdapter. Otherwise it comes from the
    ' MARKER_TABLE parameter being 1.
    bShowMarkerTable = If(IsRaptor, raptorAdapter.ShowMarkerTable, Val(ExtractParameter(TraceData, "MARKER_TABLE", -1, 1, "")) = 1)

    If AppVersion < MarkerAppVersionCutoff Then    ' For if the marker version is from before 2.0 When the ulong next member was added.
      ' Note: "Markers" array should always be size 6
      For Count = 0 To 5
        Temp = Format(Count, "")

        'create REF FREQN1
        MyData.Markers(Count).Freq = rVal(ExtractParameter(TraceData, "MKR_REF_FREQN" & Temp, -1, factor, ""))
        MyData.Markers(Count).State = Val(ExtractParameter(TraceData, "MKR_REF_FLAGS" & Temp, -1, 1, ""))
        MyData.Markers(Count).State = CInt(Val(ExtractParameter(TraceData, "MKR_REF_FLAGS" & Temp, -1, 1, "")))

        ' A marker whose State is not exactly 1 and lies outside the active channel's X range is
        ' recentred. For a range of 1e9 to 3e9, it moves to 2e9.
        If (MyData.Markers(Count).State <> 1) Then
          If (MyData.Markers(Count).Freq < GraphBoxes(MyData.ActiveChannel).MinX Or MyData.Markers(Count).Freq > GraphBoxes(MyData.ActiveChannel).MaxX) Then
            MyData.Markers(Count).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
          End If
        End If

        ' This runs before bDeltaActive is set, so it fills the reference marker and consumes any
        ' pending typed entry.
        SetMarker2Freq(MyData.Markers(Count).Freq, Count)
        ' Setting bDeltaActive makes the next SetMarker2Freq call write into DeltaMarkers. It is
        ' cleared afterward so later callers default to the reference set.
        MyData.bDeltaActive = True

        'create DLT_FREQN1
        MyData.DeltaMarkers(Count).Freq = rVal(ExtractParameter(TraceData, "MKR_DLT_FREQN" & Temp, -1, factor, ""))
        MyData.DeltaMarkers(Count).State = CInt(Val(ExtractParameter(TraceData, "MKR_DLT_FLAGS" & Temp, -1, 1, "")))

        SetMarker2Freq(MyData.DeltaMarkers(Count).Freq, Count)

        MyData.bDeltaActive = False

        ' This runs after SetMarker2Freq has already placed the delta. Recentring changes only the
        ' stored Freq, not the Point and Power computed for it.
        If ((MyData.DeltaMarkers(Count).State And MKR_FLAG_ON_OFF) = 0) Then
          If (MyData.DeltaMarkers(Count).Freq < GraphBoxes(MyData.ActiveChannel).MinX Or MyData.DeltaMarkers(Count).Freq > GraphBoxes(MyData.ActiveChannel).MaxX) Then
            MyData.DeltaMarkers(Count).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
          End If
        End If
      Next
    Else      ' Versions go here.
      ' The newer layout is loaded by one of two routines, chosen by IsSPHVnaMode.
      If IsSPHVnaMode Then
        LoadDietPepsiMarkers()
      Else
        LoadRaptorMarkers()
      End If
    End If
  End Sub
#End Region


End Class
