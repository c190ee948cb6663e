' Loads up to three traces into parallel X/Y arrays and works out default and visible axis ranges
' from them. It also smooths the main trace, returns a Y value at a given X, draws the measurement
' box, and handles clicks, drops, resizing and marker-table events. The SetData methods write
' shared state (the Def* defaults, MinX/MaxX/MinY/MaxY and MyZ), and UndoZoom and SmoothData read
' it back later. MyZ is the unsmoothed copy that SmoothData reads while it rewrites MyY, so a
' SetData call must come before smoothing. Grapher_Load creates ctlBitmap and ctlGraphics, which
' the drawing, hit-testing and Paint code need.
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Threading
Imports TraceEdit

Partial Public Class IXREMEXView
    Inherits UserControl


#Region "Shared Variables"

#Region "Button Images"

#End Region

#End Region

    ''' <summary>
    ''' Revert to unzoomed measurement
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UndoZoom()

        'Return original scaling and retore original view
        MinY = DefMinY
        ' The Def* values come from the most recent SetData call (Y with its 10% margin, X
        ' without), so undoing a zoom returns to that range rather than to raw data extremes.
        MaxY = DefMaxY
        MinX = DefMinX
        MaxX = DefMaxX
        StepY = DefStepY

        'Show zoomed measurement
        If bAutoRedraw Then SetUpControl()

    End Sub

    ''' <summary>
    ''' Apply smoothing to trace data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SmoothData()

        ' Moving average over a window of 2*nAv+1 points centred on each index, read from MyZ and
        ' written to MyY, so smoothing again starts from the original data and does not compound.
        Dim PtCount As Integer
        Dim cX As Integer
        Dim nTot As Integer
        Dim Wt As Integer
        Dim nAv As Integer
        Dim j As Integer

        ' When smoothing is off, MyY is left exactly as the last SetData stored it.
        If bTraceSmoothing Then
            'Smoothhing 2D traces
            nTot = 0
            ' Wt stays 1 for a plain mean unless bWeightAverage replaces it with a triangular
            ' weight inside each loop.
            Wt = 1
            ' Half-window width from the percentage; e.g. UBound 400 and SmoothingPercent 10 gives
            ' 400*10/200 = 20, a 41-point window.
            nAv = UBound(MyY) * SmoothingPercent / 200    'Number of points to average 

            ' Handle start of array
            For cX = 0 To nAv
                ' Near the start the window shrinks to 0..2*cX so it stays centred; at cX = 0 the
                ' point is copied unchanged.
                nTot = 0
                MyY(cX) = 0
                For PtCount = 0 To 2 * cX
                    ' Triangular weight peaking at cX+1 in the centre; e.g. cX = 2 uses points
                    ' 0..4 with weights 1,2,3,2,1, total 9.
                    If bWeightAverage Then Wt = cX - Math.Abs(cX - PtCount) + 1
                    nTot += Wt
                    MyY(cX) += Wt * MyZ(PtCount)
                Next
                ' nTot is at least 1 because every window holds the centre point with weight 1 or
                ' more, so the division cannot be by zero.
                MyY(cX) /= nTot
            Next

            ' Handle main part of array
            For cX = nAv To UBound(MyY) - nAv
                nTot = 0
                MyY(cX) = 0
                j = cX - nAv
                For PtCount = j To cX + nAv
                    ' Full-width window with weights from 1 at the edges up to nAv+1 at the
                    ' centre.
                    If bWeightAverage Then Wt = nAv - Math.Abs(cX - PtCount) + 1
                    nTot += Wt
                    MyY(cX) += Wt * MyZ(PtCount)
                Next
                MyY(cX) /= nTot
            Next

            ' Handle end of array
            For cX = UBound(MyY) - nAv To UBound(MyY)
                ' Mirrors the start handling: half-width shrinks to UBound-cX so the window never
                ' passes the last index, and the last point is copied unchanged.
                nTot = 0
                MyY(cX) = 0
                j = UBound(MyY)
                For PtCount = 2 * cX - j To j
                    ' Same triangular shape as the start, with the remaining distance to the end
                    ' as the half-width.
                    If bWeightAverage Then Wt = UBound(MyY) - cX - Math.Abs(cX - PtCount) + 1
                    nTot += Wt
                    MyY(cX) += Wt * MyZ(PtCount)
                Next
                MyY(cX) /= nTot
            Next
        End If

    End Sub

    ''' <summary>
    ''' Store the trace data within the control
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="Datalen">Trace length (if different from data size)</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)

        ' Datalen is treated as the last index, inclusive, so every array gets Datalen+1 entries.
        Dim I As Integer
        Dim Ver As Single

        ' The default -1, or any value past the end of X, is clamped to X's last index.
        If Datalen = -1 Or Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If

        Try
            ' ReDim without Preserve replaces the main arrays, which is why the trace selectors
            ' are rebuilt at the end of this method.
            ReDim MyX(Datalen), MyY(Datalen)

            ' An empty or inverted Y range, such as both bounds still zero before any data,
            ' switches on autoscaling; nothing in these methods switches it off again.
            If MinY >= MaxY Then mAutoScale = True
            ' Only the two ends are compared. If the last X is not above the first, sample indices
            ' 0..Datalen are used as X.
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)
                For I = 0 To Datalen
                    MyX(I) = X(I)
                Next
            Else
                DefMinX = 0
                DefMaxX = Datalen
                For I = 0 To Datalen
                    MyX(I) = I
                Next
            End If
            ' Only the main trace sets the default Y step; SetDataTrace1 and SetDataTrace2 leave
            ' it alone.
            DefStepY = 10
            ' Find data range
            Ver = rVal(ExtractParameter("Version", -1, 1, ""))
            ' Files reporting Version 2 or above are stored as-is, and older ones go through
            ' ConvertUnits with iUnits. The min/max seed is converted the same way so later
            ' comparisons use matching units.
            If Ver >= 2 Then
                DefMaxY = Y(0)
                DefMinY = Y(0)
            Else 'old file
                DefMaxY = ConvertUnits(Y(0), iUnits, 50)
                DefMinY = ConvertUnits(Y(0), iUnits, 50)
            End If
            For I = 0 To Datalen
                If Ver >= 2 Then
                    MyY(I) = Y(I)
                Else
                    MyY(I) = ConvertUnits(Y(I), iUnits, 50)
                End If
                ' Extremes are only tracked while autoscaling; otherwise the defaults stay at the
                ' first sample before the margin is added.
                If mAutoScale Then
                    If DefMinY > MyY(I) Then DefMinY = MyY(I)
                    If DefMaxY < MyY(I) Then DefMaxY = MyY(I)
                End If
            Next

            ' Add 10% to value range (for axis labels etc)
            DefMinY = DefMinY - 0.1 * Math.Abs(DefMinY)
            ' The margin is 10% of each bound's own magnitude, not of the span. E.g. -50..-20
            ' becomes -55..-18, and a bound of exactly 0 gets no margin.
            DefMaxY = DefMaxY + 0.1 * Math.Abs(DefMaxY)
            ' Without autoscaling the current visible range is kept, and the new defaults only
            ' take effect through UndoZoom.
            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If

            ' Unsmoothed copy taken after any unit conversion; SmoothData reads from it.
            MyZ = MyY.Clone
            HaveData = True

        Catch ex As Exception
            ' Any failure, such as Y being shorter than X, leaves two-element arrays and HaveData
            ' False instead of half-filled arrays of the new size.
            ReDim MyX(1)
            ReDim MyY(1)
            If bShowMessages Then MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            HaveData = False
        End Try

        ' Runs whether or not loading succeeded, using whatever MinY/MaxY are current.
        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, TraceData)

        ' Version here is the member, not the local Ver read from the file parameters.
        If bAutoRedraw Or Version >= 1 Then SetUpControl()

        ' Create selector for traces
        TraceXSelector =
        {
            MyX, MyX1, MyX2, MyX3, MyX4, MyX5
        }
        ' The array literals capture the array objects that exist at this moment, with index 0 for
        ' the main trace and 1 to 5 for the extra traces.
        TraceYSelector =
        {
            MyY, MyY1, MyY2, MyY3, MyY4, MyY5
        }

    End Sub

    ''' <summary>
    ''' Store the trace (1) data within the control
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="Datalen">Trace length (if different from data size)</param>
    ''' <remarks></remarks>
    Public Sub SetDataTrace1(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)

        Dim I As Short
        Dim Ver As Single

        If Datalen = -1 Or Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If
        Try
            ' Same steps as SetData but into MyX1/MyY1, and it still overwrites the shared Def*
            ' and visible ranges, so the trace loaded last sets the defaults.
            ReDim MyX1(Datalen), MyY1(Datalen)

            If MinY >= MaxY Then mAutoScale = True
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)
                For I = 0 To Datalen
                    MyX1(I) = X(I)
                Next
            Else
                DefMinX = 0
                DefMaxX = Datalen
                For I = 0 To Datalen
                    MyX1(I) = I
                Next
            End If
            ' Find data range
            Ver = rVal(ExtractParameter("Version", -1, 1, ""))
            If Ver >= 2 Then
                DefMaxY = Y(0)
                DefMinY = Y(0)
            Else 'old file
                DefMaxY = ConvertUnits(Y(0), iUnits, 50)
                DefMinY = ConvertUnits(Y(0), iUnits, 50)
            End If
            For I = 0 To Datalen
                If Ver >= 2 Then
                    MyY1(I) = Y(I)
                Else
                    MyY1(I) = ConvertUnits(Y(I), iUnits, 50)
                End If
                If mAutoScale Then
                    If DefMinY > MyY1(I) Then DefMinY = MyY1(I)
                    If DefMaxY < MyY1(I) Then DefMaxY = MyY1(I)
                End If
            Next

            ' Add 10% to value range (for axis labels etc)
            DefMinY = DefMinY - 0.1 * Math.Abs(DefMinY)
            DefMaxY = DefMaxY + 0.1 * Math.Abs(DefMaxY)
            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If

            ' When bit 0 of GetTraceStatus is set, smoothing keeps working on the main trace;
            ' otherwise it switches to this trace's data.
            If GetTraceStatus() And 1 Then
                'Copy original tace to smoothing target
                MyZ = MyY.Clone
            Else
                'copy data to main trace if necessary
                MyZ = MyY1.Clone
            End If


            HaveData = True
        Catch ex As Exception
            ReDim MyX1(1)
            ReDim MyY1(1)
            If bShowMessages Then MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            HaveData = False
        End Try

        ' Passes an empty last argument where SetData passes TraceData.
        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, "")

        ' Unlike SetData, only bAutoRedraw triggers a redraw here.
        If bAutoRedraw Then SetUpControl()
    End Sub

    ''' <summary>
    ''' Store the trace (2) data within the control
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="Datalen">Trace length (if different from data size)</param>
    ''' <remarks></remarks>
    Public Sub SetDataTrace2(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)

        Dim I As Short
        Dim Ver As Single

        If Datalen = -1 Or Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If
        Try
            ' Identical flow to SetDataTrace1, filling MyX2/MyY2 and likewise overwriting the
            ' shared ranges.
            ReDim MyX2(Datalen), MyY2(Datalen)

            If MinY >= MaxY Then mAutoScale = True
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)
                For I = 0 To Datalen
                    MyX2(I) = X(I)
                Next
            Else
                DefMinX = 0
                DefMaxX = Datalen
                For I = 0 To Datalen
                    MyX2(I) = I
                Next
            End If
            ' Find data range
            Ver = rVal(ExtractParameter("Version", -1, 1, ""))
            If Ver >= 2 Then
                DefMaxY = Y(0)
                DefMinY = Y(0)
            Else 'old file
                DefMaxY = ConvertUnits(Y(0), iUnits, 50)
                DefMinY = ConvertUnits(Y(0), iUnits, 50)
            End If
            For I = 0 To Datalen
                If Ver >= 2 Then
                    MyY2(I) = Y(I)
                Else
                    MyY2(I) = ConvertUnits(Y(I), iUnits, 50)
                End If
                If mAutoScale Then
                    If DefMinY > MyY2(I) Then DefMinY = MyY2(I)
                    If DefMaxY < MyY2(I) Then DefMaxY = MyY2(I)
                End If
            Next

            ' Add 10% to value range (for axis labels etc)
            DefMinY = DefMinY - 0.1 * Math.Abs(DefMinY)
            DefMaxY = DefMaxY + 0.1 * Math.Abs(DefMaxY)
            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If

            ' Bit 0 of GetTraceStatus again chooses between the main trace and this one as the
            ' smoothing source.
            If GetTraceStatus() And 1 Then
                'Copy original tace to smoothing target
                MyZ = MyY.Clone
            Else
                'copy data to main trace if necessary
                MyZ = MyY2.Clone
            End If

            HaveData = True
        Catch ex As Exception
            ReDim MyX2(1)
            ReDim MyY2(1)
            If bShowMessages Then MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            HaveData = False
        End Try

        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, "")

        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub IXREMEXView_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus

        ' Clearing the flag when focus leaves means DragEnter accepts drops again even if the drag
        ' that set it did not complete here.
        dragInitiator = False
    End Sub

    ''' <summary>
    ''' A file dropped on the view (from the file manager, or another view's Drag Overlay) is
    ''' handed to the host to open: OpenThisFile is raised with the file name as sender. A drag
    ''' started on this view is not taken back.
    ''' </summary>
    Private Sub IXREMEXView_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        ' Leaving Effect at its default for other cases refuses the drop, so DragDrop is not
        ' raised for drags started here or for other data formats.
        If Not dragInitiator AndAlso (e.Data.GetDataPresent(DataFormats.FileDrop) Or e.Data.GetDataPresent(DataFormats.StringFormat)) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub IXREMEXView_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        ' FileDrop yields a string array. Plain text is wrapped as a one-element array so both
        ' forms reach the same call.
        Dim Files() As String = e.Data.GetData(DataFormats.FileDrop)
        If Files Is Nothing Then Files = {e.Data.GetData(DataFormats.StringFormat)}
        ' Only the first dropped name is passed on; any others are ignored.
        RaiseEvent OpenThisFile(Files(0), New EventArgs())
    End Sub

    Private Sub IXREMEXView_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        Dim X As Single
        Dim Y As Single
        Dim HalfWidth As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim HalfWidth2 As Single


        ' Any click ends the resizing state that Resize sets when zooming is allowed.
        IsResizing = False

        Try

            ' Re-measures the title to get its clickable box. It is centred horizontally and runs
            ' from y = 2 to its height plus 2; e.g. width 800 and title width 200 give x from 300
            ' to 500.
            Using TitleFont As New Font("Arial", 1.4 * GetFontScale)
                X = ctlGraphics.MeasureString(sTitle, TitleFont).Width
                HalfWidth = (MyTarget.Width - X) / 2
                Y = ctlGraphics.MeasureString(sTitle, TitleFont).Height + 2
            End Using
            If e.X >= HalfWidth And
                e.X <= HalfWidth + X And
                e.Y >= 2 And
                e.Y <= Y Then

                'Title has been clicked
                TitleChange()
            End If

            ' The subtitle box starts directly under the title box, using the title height Y from
            ' above.
            Using SubtitleFont As New Font("Arial", 1.2 * GetFontScale)
                X2 = ctlGraphics.MeasureString(sSubtitle, SubtitleFont).Width
                HalfWidth2 = (MyTarget.Width - X2) / 2
                Y2 = ctlGraphics.MeasureString(sSubtitle, SubtitleFont).Height + 4
            End Using
            ' Each check is independent, so a click is tested against both regions.
            If e.X >= HalfWidth2 And
                e.X <= HalfWidth2 + X2 And
                e.Y >= 2 + Y And
                e.Y <= Y2 + 2 + Y Then

                'Subtitle has been clicked
                SubTitleChange()
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub UserControl1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Layout is rebuilt before the marker table is stretched to the new control width.
        SetUpControl()
        SetupMarkerTable()
        markerTable.Width = Width
        markerTable.Invalidate()
        Invalidate()
        ' IsResizing is only set when zooming is enabled; a later MouseClick clears it.
        If bCanZoom = True Then
            IsResizing = True
        Else
            IsResizing = False
        End If

    End Sub

    Private Sub MarkerTable_SelectRow(sender As Object, e As RowSelectionEventArgs) Handles markerTable.SelectRow

        ' Row index minus one, so table row 1 selects marker 0.
        ActiveMarker = CShort(e.SelectedRowIndex - 1)

        ' Delta rows make the delta marker active; every other row type clears it.
        If e.SelectedRowType = IXREMEX.MarkerMode.Delta Then
            bDeltaActive = True
        Else
            bDeltaActive = False
        End If

        markerTable.Invalidate()

        ' The table is drawn before the trace when it is visible.
        If bShowMarkerTable Then DrawMarkerTable()

        DrawData()

    End Sub

#Region "Marker Modes"

    Private Sub MarkerTable_ModeSelect(sender As Object, e As MarkerModeSelectEventArgs) Handles markerTable.MarkerModeSelect

        ' Records which marker the mode popup was opened for, before the popup is shown.
        editMarkerNum = e.MarkerNumber

        ' The popup is placed at the screen position of the clicked cell and preselects that
        ' marker's current mode.
        markerModeControl.ShowAtPoint(PointToScreen(e.Location), e.PopupWidth)
        markerModeControl.SetSelectedItem(markerTable.GetMarkerMode(e.MarkerNumber))

    End Sub


#End Region

    ''' <summary>
    ''' Contol form load
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Grapher_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Static flag, so the off-screen bitmaps are created once, at the control size of the
        ' first Load.
        Static m As Boolean

        MyDoc.DefaultPageSettings.Color = True

        ' Resets the current thread's culture to en-US on every load, which fixes number
        ' formatting such as the period decimal separator.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        If m = False Then
            formBitmap = New Bitmap(Me.Width, Me.Height)
            ctlBitmap = New Bitmap(Me.Width, Me.Height)
            formGraphics = Graphics.FromImage(formBitmap)
            ctlGraphics = Graphics.FromImage(ctlBitmap)
            m = True
        End If

    End Sub

    ''' <summary>
    ''' Marker table has been revised. Update the display.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MakerTable_DataSourceChanged(sender As Object, e As EventArgs) Handles markerTable.DataSourceChanged

        ' Redraws the marker table onto the control image and then requests a repaint.
        markerTable.Invalidate()
        DrawMarkerTable()
        Invalidate()

    End Sub

    ''' <summary>
    ''' Output data to device
    ''' </summary>
    ''' <param name="o"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Grapher_Paint(ByVal o As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Painting only copies ctlBitmap; drawing goes through ctlGraphics, so changes appear
        ' after Invalidate.
        e.Graphics.DrawImage(ctlBitmap, 0, 0)
    End Sub

    ''' <summary>
    ''' Returns the y value of the trace at the specified X value
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="SnapToDataPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetYValue(ByRef a As Single, Optional ByVal SnapToDataPoint As Boolean = False) As Single
        ' Assumes MyX ascending. The scan stops at the first X above a; if none is found, i ends
        ' at the last index.
        Dim i As Short
        Dim v As Single

        ' a is ByRef and is replaced with the chosen sample's X. E.g. MyX 0,10,20 and a = 12: the
        ' scan ends at i = 2, index 1 is closer (2 versus 8), so a becomes 10.
        If SnapToDataPoint = True Then
            ' Snap to nearest X value
            For i = 0 To UBound(MyX) - 1
                If MyX(i) > a Then Exit For
            Next
            If i > 0 Then
                If Math.Abs(MyX(i) - a) > Math.Abs(MyX(i - 1) - a) Then
                    i = i - 1
                End If
            End If
            a = MyX(i)
            v = MyY(i)
        Else
            For i = 0 To UBound(MyX) - 1
                If MyX(i) > a Then Exit For
            Next
            ' Linear interpolation between the samples either side of a. E.g. MyX 0,10,20,30, MyY
            ' 0,5,15,25, a = 12: i = 2, v = 5 + 2/10*10 = 7. Below MyX(0), or past the
            ' second-to-last X, the sample at i is returned as is.
            If i > 0 And i < UBound(MyX) Then
                v = MyY(i - 1) + (a - MyX(i - 1)) / (MyX(i) - MyX(i - 1)) * (MyY(i) - MyY(i - 1))
            Else
                v = MyY(i)
            End If
        End If

        Return v

    End Function

    ''' <summary>
    ''' draw the measurement box
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DrawMeasurementWindow()
        ' Draws a banner row and a parameter box anchored to the bottom of MyTarget, with text
        ' columns laid out from MeasurementText.
        Dim iLen As Integer
        Dim iHeight As Integer
        Dim PointY As Integer
        Dim PointX As Integer
        Dim sString As String
        Dim i As Short
        Dim fS As Single = GetFontScale()
        Dim MyFont As New Font("Arial", fS)
        Dim MyBrush As New SolidBrush(cTextColor)
        Dim MyBack As New SolidBrush(cTableBack)
        Dim MyPen As New Pen(cTextColor, 3)
        ' The pen's colour is replaced with white, so the outline ignores cTextColor.
        MyPen.Color = Color.White

        ' Calculate the font height
        iHeight = MyFont.Height + 4
        iLen = ctlGraphics.MeasureString("H", MyFont).Width
        Dim dx As Integer = 4

        Dim ParamWidth As Integer = MyTarget.Width - MeasurementWidth - 2 * dx - 4
        ' Box top sits MeasurementHeight rows above the bottom; e.g. height 600, 2 rows of 20
        ' gives 558.
        Dim ParamBoxTop As Integer = MyTarget.Height - MeasurementHeight * iHeight - 2
        Dim ParamBoxHeight As Integer = MyTarget.Height - ParamBoxTop - 2 + iHeight
        ' Moves the box up by the marker table's height, (iMarkerRows + 1) rows of iHeight+2 plus
        ' 2, so the two do not overlap.
        If bShowMarkerTable Then ParamBoxTop = ParamBoxTop - ((iMarkerRows + 1) * (iHeight + 2) + 2)
        ' In preview mode 2 the field value replaces the computed top, overriding both
        ' calculations above.
        If iPreviewMode = 2 Then ParamBoxTop = Me.ParamBoxTop
        PointY = ParamBoxTop - iHeight - 1

        'display the measurement window box
        ctlGraphics.FillRectangle(MyBack, dx, PointY, ParamWidth, iHeight + 2)
        ctlGraphics.DrawRectangle(MyPen, dx + 1, PointY, ParamWidth, ParamBoxHeight - 2)

        'draw the measurement mode banner
        PointY = ParamBoxTop - iHeight + 2
        ' Preview mode 2 switches text to black for the banner and every row below it.
        If iPreviewMode = 2 Then MyBrush.Color = Color.Black
        ctlGraphics.DrawString(sMeasurementMode, MyFont, MyBrush, dx + 8, PointY)

        'display the measurement parameters
        If MeasurementHeight < 3 Then
            'two row display
            For i = 0 To MeasurementHeight - 1
                ' Fewer than three rows: label on the left, value right-aligned to the box edge.
                PointY = i * iHeight + 1 + ParamBoxTop
                sString = MeasurementText(i, 0)
                PointX = dx + 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 1)
                PointX = dx + ParamWidth - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
            Next
        ElseIf ActiveMeasurement = 11 Or ActiveMeasurement = 14 Or ActiveMeasurement = 15 Then
            'six row display
            For i = 0 To MeasurementHeight - 1
                PointY = i * iHeight + 1 + ParamBoxTop
                sString = MeasurementText(i, 0)
                PointX = dx + 10
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 1)
                ' Columns are right-aligned at multiples of ParamWidth/MeasurementWidth; e.g.
                ' ParamWidth 700 and width 7 put column 1's right edge at 4+200-4 = 200.
                PointX = dx + ParamWidth / MeasurementWidth * 2 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 2)
                PointX = dx + ParamWidth / MeasurementWidth * 3 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 3)
                PointX = dx + ParamWidth / MeasurementWidth * 4 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 4)
                PointX = dx + ParamWidth / MeasurementWidth * 5 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                ' Measurement 15 adds a sixth column at the next multiple.
                If ActiveMeasurement = 15 Then
                    'database measurement may contain margin data
                    sString = MeasurementText(i, 5)
                    PointX = dx + ParamWidth / MeasurementWidth * 6 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                    ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                End If
            Next
        Else
            ' normal 6 row display
            For i = 0 To MeasurementHeight - 1
                PointY = i * iHeight + 1 + ParamBoxTop
                sString = MeasurementText(i, 0)
                PointX = dx + 10
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 1)
                ' In this layout the column step is ParamWidth divided by MeasurementHeight, with
                ' seven columns per row.
                PointX = dx + ParamWidth / MeasurementHeight * 2 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 2)
                PointX = dx + ParamWidth / MeasurementHeight * 3 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 3)
                PointX = dx + ParamWidth / MeasurementHeight * 4 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 4)
                PointX = dx + ParamWidth / MeasurementHeight * 5 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 5)
                PointX = dx + ParamWidth / MeasurementHeight * 6 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
                sString = MeasurementText(i, 6)
                PointX = dx + ParamWidth / MeasurementHeight * 7 - ctlGraphics.MeasureString(sString, MyFont).Width - 4
                ctlGraphics.DrawString(sString, MyFont, MyBrush, PointX, PointY)
            Next

        End If

        ' Explicit disposal of the GDI objects, since they are not in Using blocks.
        MyFont.Dispose()
        MyBrush.Dispose()
        MyBack.Dispose()
        MyPen.Dispose()

    End Sub

#Region "Marker Settings"
    ''' <summary>
    ''' Flag to indicate whether marker numbers are printed on screen
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ShowMarkerNumbers() As Boolean
        Get
            ShowMarkerNumbers = bShowMarkerNumbers
        End Get
        Set(ByVal Value As Boolean)
            bShowMarkerNumbers = Value
            ' Each setter here only redraws when bAutoRedraw is set.
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' Marker display color field
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MarkerColor As Color
        Get
            Return cMarkerColor
        End Get
        Set(value As Color)
            cMarkerColor = value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' Marker state property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Default Public Property SetMarkerState(ByVal MarkerNumber As Short) As Boolean
        Get
            ' MarkerNumber is 1-based, valid from 1 to the array length; out of range, the getter
            ' returns False and the setter does nothing.
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                SetMarkerState = Markers(MarkerNumber - 1).State And MarkerStates.Enable
            End If
        End Get
        Set(ByVal Value As Boolean)
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                If Value Then
                    ' The setter sets bit 0 with Or 1 and clears it with And &HFFFE, keeping the
                    ' other bits.
                    Markers(MarkerNumber - 1).State = Markers(MarkerNumber - 1).State Or 1
                Else
                    Markers(MarkerNumber - 1).State = Markers(MarkerNumber - 1).State And &HFFFE
                End If
                If bAutoRedraw Then SetUpControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Delta marker state property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SetDeltaMarkerState(ByVal MarkerNumber As Short) As Boolean
        Get
            ' Reads and writes the same Markers entries and bit as SetMarkerState.
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                SetDeltaMarkerState = Markers(MarkerNumber - 1).State And MarkerStates.Enable
            End If
        End Get
        Set(ByVal Value As Boolean)
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                If Value Then
                    Markers(MarkerNumber - 1).State = Markers(MarkerNumber - 1).State Or 1
                Else
                    Markers(MarkerNumber - 1).State = Markers(MarkerNumber - 1).State And &HFFFE
                End If
                If bAutoRedraw Then SetUpControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Marker frequency property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SetMarker(ByVal MarkerNumber As Short) As Single
        Get
            ' Out-of-range numbers return 0. The setter flags a change and leaves positioning to
            ' SetMarker2Freq.
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                SetMarker = Markers(MarkerNumber - 1).Freq
            End If
        End Get
        Set(ByVal Value As Single)
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                bIHaveChanged = True
                SetMarker2Freq(Value, MarkerNumber)
                If bAutoRedraw Then SetUpControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Marker frequency property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SetDeltaMarker(ByVal MarkerNumber As Short) As Single
        Get
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                ' Same Markers entry and frequency as SetMarker.
                SetDeltaMarker = Markers(MarkerNumber - 1).Freq
            End If
        End Get
        Set(ByVal Value As Single)
            If MarkerNumber > 0 And MarkerNumber <= UBound(Markers) + 1 Then
                bIHaveChanged = True
                SetMarker2Freq(Value, MarkerNumber)
                If bAutoRedraw Then SetUpControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' flag to indicate whether markers snap to the measured data
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SnapMarkerstoData As Boolean
        Get
            Return bSnaptoPoint
        End Get
        Set(value As Boolean)
            bSnaptoPoint = value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' Flag to indicate whether marker functionality is enabled
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AllowMarkers As Boolean
        Get
            Return bAllowMarkers
        End Get
        Set(value As Boolean)
            bAllowMarkers = value
            ' Disabling markers also hides the table; enabling them does not show it again.
            If bAllowMarkers = False Then bShowMarkerTable = False
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Adds a fixed 107 to the value, while DefaultTransform returns it unchanged; both take and
    ''' return a Double.
    ''' </summary>
    Private Function DBUVTransform(inVal As Double) As Double

        Return inVal + 107

    End Function

    Private Function DefaultTransform(inVal As Double) As Double

        Return inVal

    End Function

End Class
